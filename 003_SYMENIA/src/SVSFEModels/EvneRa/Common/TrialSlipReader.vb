' Decodes an LZ4-compressed binary file of trial slip surfaces into the 3D and 2D groups held in
' Groups3d and Groups2d. Read is the entry point: it opens the .svas file beside the given path or
' the supplied stream, reads a fixed-width version and group counts, hands each group to
' Read3dGroup or Read2dGroup, then checks a trailing integrity value. Most surface fields are
' stored as zigzag varints holding the difference from the previous surface. Each group reader
' therefore keeps a running previous surface, which it clears every 50 surfaces or after a
' sentinel value sets needReset. The reader and version fields are set by Read and used by every
' helper, so the helpers only work during a Read call.
Imports System.IO
Imports System.IO.Compression
Imports NLog
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json.Utilities
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels.EvneRa.Common
Public Class TrialSlipReader

    ''' <summary>
    ''' Each entry pairs a group id with its surfaces, in file order; Read appends and never clears,
    ''' so calling Read twice duplicates groups, and a failed Read can leave the groups read before
    ''' the failure in place.
    ''' </summary>
    Public Groups3d As New List(Of (Integer, List(Of Slope_DEF.OneSlipSurface_3D)))
    Public Groups2d As New List(Of (Integer, List(Of Slope_DEF.OneSlipSurface)))


    Private fpath As String
    Private stream As Stream = Nothing
    Private version As Integer

    ''' <summary>
    ''' Swaps the extension of svaPath for ".svas" in the same folder, e.g. "C:\a\b.sva" becomes
    ''' "C:\a\b.svas".
    ''' </summary>
    Public Sub New(svaPath As String)
        fpath = Path.Combine(Path.GetDirectoryName(svaPath), Path.GetFileNameWithoutExtension(svaPath)) + ".svas"
    End Sub

    Public Sub New(stream As Stream)
        Me.stream = stream
    End Sub

    ''' <summary>
    ''' Shared by all private decode helpers; it is assigned only inside Read and refers to a
    ''' disposed reader afterwards.
    ''' </summary>
    Private reader As BinaryReader

    Public Function Read() As Boolean
        If stream Is Nothing AndAlso Not File.Exists(fpath) Then
            Return False
        End If
        ' A stream passed to the constructor is the Using variable here, so it is disposed when
        ' Read returns, like the file stream.
        Using fs As Stream = If(stream Is Nothing, New IO.FileStream(fpath, FileMode.Open, FileAccess.Read), stream), ms As New LZ4.LZ4Stream(fs, LZ4.LZ4StreamMode.Decompress, LZ4.LZ4StreamFlags.IsolateInnerStream, 10 * 1024 * 1024), reader As New BinaryReader(ms, System.Text.Encoding.UTF8, True)

            Me.reader = reader
            Try
                ' Version and the two group counts are fixed 4-byte integers; almost everything
                ' after them is varint-coded through ReadInt or ReadFloat.
                Me.version = reader.ReadInt32()
                Dim numOfGroups3d As Integer = reader.ReadInt32()
                For i As Integer = 0 To numOfGroups3d - 1
                    Groups3d.Add(Read3dGroup())
                Next

                Dim numOfGroups2d As Integer = reader.ReadInt32()
                For i As Integer = 0 To numOfGroups2d - 1
                    Groups2d.Add(Read2dGroup())
                Next

                ' The trailer is read as a zigzag varint, not a fixed Int32, so it must equal
                ' 1234567 after varint decoding.
                Dim checkInt As Integer = ReadInt()
                If checkInt <> 1234567 Then
                    Throw New InvalidDataException("Trial slip surfaces integrity check failed")
                End If
                Return True
            Catch ex As Exception
                LogManager.GetCurrentClassLogger().Warn("Trial slip surfaces file seems to be corrupt.")
                Return False
            End Try
        End Using


    End Function

    ''' <summary>
    ''' Shared by both group readers and across groups; set by IntToFloat and cleared by the next
    ''' surface that restarts its baseline.
    ''' </summary>
    Private needReset As Boolean = False
    ''' Return SolrotorId and GroupId
    Public Shared Function GroupIdToSolrotorId(groupId As Integer) As (Integer, Integer)
        ' The arithmetic shift keeps the top 8 bits and the mask keeps the low 24 bits, e.g.
        ' &H03000010 gives solrotorId 3 and group 16, returned as (16, 3) with the group part
        ' first.
        Dim solrotorId As Integer = groupId >> 24
        Dim groupIdSOLROTOR As Integer = groupId And &HFFFFFF
        Return (groupIdSOLROTOR, solrotorId)
    End Function

    Private Function Read3dGroup() As (Integer, List(Of Slope_DEF.OneSlipSurface_3D))
        Dim groupId As Integer = reader.ReadInt32()
        Dim totalSlipsInGroup As Integer = reader.ReadInt32()
        ' A negative count makes this constructor throw, which Read catches.
        Dim group As New List(Of Slope_DEF.OneSlipSurface_3D)(totalSlipsInGroup) 'Allocate complete list

        Dim last As New Slope_DEF.OneSlipSurface_3D
        Dim lastElli As New Slope_DEF.Ellipsoid

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''' Define Data Mask ''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''----- Read Data Length Indicator ****

        Dim testBit As Byte = &H1

        For i As Integer = 0 To totalSlipsInGroup - 1
            Dim surf As New Slope_DEF.OneSlipSurface_3D

            ''' Assign an Asume Previous Slip Circle '''
            ''' Use a baseline circle every few circles '''
            If needReset OrElse i Mod 50 = 0 Then
                ' Restarting from a default surface at i = 0, 50, 100 and so on, or after a NaN,
                ' means decoding can resume from a zero baseline instead of deltas stretching back
                ' to the group start.
                last = New Slope_DEF.OneSlipSurface_3D
                lastElli = New Slope_DEF.Ellipsoid
                needReset = False
            End If

            ' Bit 0 method changed, 1 ellipsoid, 2 wedges, 3 outline, 4 valid FOS, 5 all weak
            ' surfaces enabled, 6 all wedges enabled, 7 centre taken from ellipsoid; e.g. &H12
            ' sets bits 1 and 4 only.
            Dim boolByte1 As Byte = reader.ReadByte()
            Dim isMethodChanged = (boolByte1 And testBit) > 0
            Dim hasEllipsoid = (boolByte1 And (testBit << 1)) > 0
            Dim hasSingleWedges = (boolByte1 And (testBit << 2)) > 0
            Dim hasSlipOutline = (boolByte1 And (testBit << 3)) > 0
            Dim validFOS = (boolByte1 And (testBit << 4)) > 0
            Dim allWZsEnabled = (boolByte1 And (testBit << 5)) > 0
            Dim allWedgesEnabled = (boolByte1 And (testBit << 6)) > 0
            Dim useEllipsoidCenter = (boolByte1 And (testBit << 7)) > 0
            surf.ValidFOS = validFOS
            '' 3D slip surf
            If isMethodChanged Then
                surf.MethodIndex = CType(reader.ReadByte(), Constant.METHOD_INDEX)
            Else
                surf.MethodIndex = last.MethodIndex
            End If
            ' Status and FactorOfSafety are stored as absolute values, unlike the delta-coded
            ' fields that follow.
            surf.Status = CType(reader.ReadByte(), SlidingMass3D.SolveStatus)
            surf.FactorOfSafety = ReadFloat()
            ' FOS_Lowest is present only from version 1002000; older files get 0.
            If version >= 1002000 Then
                surf.FOS_Lowest = ReadFloat()
            Else
                surf.FOS_Lowest = 0
            End If
            ' Delta fields add the decoded value to the previous surface's field, e.g. previous
            ' IterationIndex 40 plus a stored 3 gives 43.
            surf.IterationIndex = last.IterationIndex + ReadInt()
            surf.SubIndex = last.SubIndex + ReadInt()

            If allWedgesEnabled = False Then
                ' An explicit flag integer is present only when bit 6 is clear; otherwise nothing
                ' is read and every wedge is marked enabled.
                surf.EnabledWedges = New SlipEnabledFlags(ReadInt()) 'like number 186: 10111010 -> 7 values -- mutiple can be set
            Else
                surf.EnabledWedges = New SlipEnabledFlags(True)
            End If

            If allWZsEnabled = False Then
                surf.EnabledWeakSurfs = New SlipEnabledFlags(ReadInt())
            Else
                surf.EnabledWeakSurfs = New SlipEnabledFlags(True)
            End If


            ' EnabledBedding is a running delta like the index fields, not a flag set.
            surf.EnabledBedding = last.EnabledBedding + ReadInt()

            surf.RotationAngle = last.RotationAngle + CSng(ReadFloat())

            surf.maxDepth = last.maxDepth + CSng(ReadFloat())

            surf.Volume = last.Volume + CSng(ReadFloat())

            surf.alphaX = last.alphaX + CSng(ReadFloat())

            '' This is to skip an obsolete field from previous version (V54041, 2022-07-14)
            If version < 54041 Then ReadFloat()


            ' Files older than version 54041 carry one extra float before this point, which the
            ' line above discards so the following fields line up.
            surf.topCenterPoint.X = last.topCenterPoint.X + ReadFloat()
            surf.topCenterPoint.Y = last.topCenterPoint.Y + ReadFloat()
            surf.topCenterPoint.Z = last.topCenterPoint.Z + ReadFloat()

            surf.topRadius = last.topRadius + CSng(ReadFloat())
            surf.topRadiusY = last.topRadiusY + CSng(ReadFloat())

            '' 3D Slip surface may have an Ellipsoid, each slip surface includes the ellipsoid for compuation


            If hasEllipsoid Then
                surf.Ellipzoid = New Slope_DEF.Ellipsoid
                ' Ellipsoid deltas are taken from lastElli, the most recent surface that had an
                ' ellipsoid, which can be older than the previous surface.
                surf.Ellipzoid.x0 = lastElli.x0 + ReadFloat()
                surf.Ellipzoid.y0 = lastElli.y0 + ReadFloat()
                surf.Ellipzoid.z0 = lastElli.z0 + ReadFloat()

                surf.Ellipzoid.rx = lastElli.rx + ReadFloat()
                surf.Ellipzoid.ry = lastElli.ry + ReadFloat()
                surf.Ellipzoid.rz = lastElli.rz + ReadFloat()
                ' ny is stored only from version 54041; older files leave it at the Ellipsoid
                ' default.
                If version >= 54041 Then
                    surf.Ellipzoid.ny = lastElli.ny + CSng(ReadFloat())
                End If
            End If

            '' Center Point
            If Not useEllipsoidCenter Then
                ' When bit 7 is set no centre is stored and the ellipsoid centre just decoded is
                ' copied.
                surf.centerPoint.X = last.centerPoint.X + ReadFloat()
                surf.centerPoint.Y = last.centerPoint.Y + ReadFloat()
                surf.centerPoint.Z = last.centerPoint.Z + ReadFloat()
            Else
                ''Use Ellipzoid center as slip surface center point
                surf.centerPoint.X = surf.Ellipzoid.x0
                surf.centerPoint.Y = surf.Ellipzoid.y0
                surf.centerPoint.Z = surf.Ellipzoid.z0
            End If


            '' 3D Slip surface may have point outlines (to construct faces for meshing)
            If hasSlipOutline Then
                ' Points are delta-coded from the origin, and the running point carries across
                ' polygon boundaries, so a polygon's first point is relative to the previous
                ' polygon's last point.
                Dim totalLists = ReadInt
                surf.SurfaceOutline = New List(Of PointList)(totalLists)
                Dim last3DPoint As New SIMPLE_3D_POINT_F(0, 0, 0)
                For j As Integer = 0 To totalLists - 1 'Parse each polygons
                    Dim totalPoints = ReadInt()
                    Dim newPtList = New PointList(totalPoints)
                    For k As Integer = 0 To totalPoints - 1
                        Dim x As Single = last3DPoint.X + CSng(ReadFloat())
                        Dim y As Single = last3DPoint.Y + CSng(ReadFloat())
                        Dim z As Single = last3DPoint.Z + CSng(ReadFloat())
                        Dim current3DPoint As New SIMPLE_3D_POINT_F(x, y, z)
                        newPtList.Points.Add(current3DPoint)
                        last3DPoint = current3DPoint
                    Next
                    surf.SurfaceOutline.Add(newPtList)
                Next
            End If

            '' 3D Slip surface may have multiple wedges called Discontinuities in UI (used to do the thrust or reversed planes)

            If hasSingleWedges Then
                ' Wedge values are stored absolutely, with no delta against earlier wedges or
                ' surfaces.
                Dim totalWedges = ReadInt()
                surf.WedgeList = New List(Of Slope_DEF.Wedge)(totalWedges)

                For k As Integer = 0 To totalWedges - 1
                    Dim wedge As New Slope_DEF.Wedge

                    wedge.A = ReadFloat()
                    wedge.B = ReadFloat()
                    wedge.C = ReadFloat()
                    wedge.D = ReadFloat()
                    wedge.Dip = ReadFloat()
                    wedge.DipDir = ReadFloat()
                    wedge.Discontinuity_Soil_Index = ReadInt()
                    wedge.x0 = ReadFloat()
                    wedge.y0 = ReadFloat()
                    wedge.z0 = ReadFloat()
                    surf.WedgeList.Add(wedge)
                Next
            End If

            ' Surfaces without an ellipsoid leave lastElli unchanged for later surfaces.
            If surf.Ellipzoid IsNot Nothing Then lastElli = surf.Ellipzoid

            surf.Round()
            group.Add(surf)
            ' The stored surface becomes the delta base for the next one.
            last = surf
        Next

        Return (groupId, group)
    End Function

    Private Function Read2dGroup() As (Integer, List(Of Slope_DEF.OneSlipSurface))
        Dim groupId As Integer = reader.ReadInt32()
        Dim totalSlipsInGroup As Integer = reader.ReadInt32()
        Dim group As New List(Of Slope_DEF.OneSlipSurface)(totalSlipsInGroup) 'Allocate complete list

        Dim last As New Slope_DEF.OneSlipSurface

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''' Define Data Mask ''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''----- Read Data Length Indicator ****

        Dim testBit As Byte = &H1

        For i As Integer = 0 To totalSlipsInGroup - 1
            Dim surf As New Slope_DEF.OneSlipSurface

            ''' Assign an Asume Previous Slip Circle '''
            ''' Use a baseline circle every few circles '''
            If needReset OrElse i Mod 50 = 0 Then
                last = New Slope_DEF.OneSlipSurface
                needReset = False
            End If

            ' Bit 0 method changed, 1 valid FOS, 2 circle, 3 composite, 4 slip-surface points, 5
            ' composite vertex points.
            Dim boolByte1 As Byte = reader.ReadByte()
            Dim isMethodChanged = (boolByte1 And testBit) > 0
            surf.ValidFOS = (boolByte1 And (testBit << 1)) > 0
            surf.blnCircle = (boolByte1 And (testBit << 2)) > 0
            surf.blnComposite = (boolByte1 And (testBit << 3)) > 0
            Dim hasVertexCompPoints = (boolByte1 And (testBit << 5)) > 0
            Dim hasSlipsurfPoints = (boolByte1 And (testBit << 4)) > 0
            If isMethodChanged Then
                surf.MethodIndex = CType(reader.ReadByte(), Constant.METHOD_INDEX)
            Else
                surf.MethodIndex = last.MethodIndex
            End If


            '''' Readings 
            surf.slipSurfaceStatus = CType(reader.ReadByte(), Slope_DEF.SlipSurface_Status)
            surf.FactorOfSafety = ReadFloat()
            If version >= 1002000 Then
                surf.FOS_Lowest = ReadFloat()
            Else
                surf.FOS_Lowest = 0
            End If
            ' From here on, fields other than the point arrays are deltas against the previous 2D
            ' surface in this group.
            surf.IterationIndex = last.IterationIndex + ReadInt()

            surf.maxDepth = last.maxDepth + CSng(ReadFloat())

            ''start from last then positive increment or zero (another value)
            surf.SlipRadius = last.SlipRadius + ReadFloat()

            surf.centerPoint.X = last.centerPoint.X + ReadFloat()
            surf.centerPoint.Y = last.centerPoint.Y + ReadFloat()

            surf.nVertex = last.nVertex + ReadInt()
            surf.nVertexComp = last.nVertexComp + ReadInt()

            surf.leftLow.X = last.leftLow.X + ReadFloat()
            surf.leftLow.Y = last.leftLow.Y + ReadFloat()

            surf.leftUp.X = last.leftUp.X + ReadFloat()
            surf.leftUp.Y = last.leftUp.Y + ReadFloat()

            surf.rightLow.X = last.rightLow.X + ReadFloat()
            surf.rightLow.Y = last.rightLow.Y + ReadFloat()

            surf.rightUp.X = last.rightUp.X + ReadFloat()
            surf.rightUp.Y = last.rightUp.Y + ReadFloat()


            If hasVertexCompPoints Then
                ' A count of 0 yields an empty array because New T(-1) {} has length zero; points
                ' are delta-coded from the origin within this array only.
                Dim total = ReadInt
                Dim lastPt As New SIMPLE_2D_POINT_D(0, 0)
                surf.pVertexCompPoints = New SIMPLE_2D_POINT_D(total - 1) {}
                For j As Integer = 0 To total - 1
                    Dim x As Double = lastPt.X + ReadFloat()
                    Dim y As Double = lastPt.Y + ReadFloat()
                    surf.pVertexCompPoints(j) = New SIMPLE_2D_POINT_D(x, y)
                    lastPt = surf.pVertexCompPoints(j)
                Next
            End If

            If hasSlipsurfPoints Then
                Dim total = ReadInt
                Dim lastPt As New SIMPLE_2D_POINT_D(0, 0)
                surf.pVertexSlipSurfacePoints = New SIMPLE_2D_POINT_D(total - 1) {}
                For j As Integer = 0 To total - 1
                    Dim x As Double = lastPt.X + ReadFloat()
                    Dim y As Double = lastPt.Y + ReadFloat()
                    surf.pVertexSlipSurfacePoints(j) = New SIMPLE_2D_POINT_D(x, y)
                    lastPt = surf.pVertexSlipSurfacePoints(j)
                Next
            End If


            group.Add(surf)
            last = surf
        Next

        Return (groupId, group)
    End Function

    Private Function IntToFloat(ByVal n As Long) As Double
        ' This exact stored value is a sentinel: it yields NaN and forces the next surface to
        ' restart from a default baseline.
        If n = 4611686018427387903L Then
            needReset = True
            Return Double.NaN
        End If
        ' Values are fixed-point with three decimals, e.g. a stored 1000 gives 1.0 and -2 gives
        ' -0.002.
        Return Math.Round(n / 1000, 3)
    End Function

    ''' Decode Varint
    Private Function ReadVarint() As Long
        Dim val As ULong = 0
        Dim n As Integer = 0
        Dim b As ULong = reader.ReadByte()
        Do While (b And &H80UL) > 0
            val = val Or CULng(b And &H7FUL) << n
            n += 7
            b = reader.ReadByte()
        Loop
        val = val Or (b << n)
        Return DecodeZigzag(val)
    End Function


    Private Function ReadInt() As Integer
        ' CInt throws on values outside the Int32 range, and Read turns that into a False result.
        Return CInt(ReadVarint())
    End Function

    Private Function ReadFloat() As Double
        Return IntToFloat(ReadVarint())
    End Function

    Private Function DecodeZigzag(ByVal val As ULong) As Long
        ' Even raw values map to non-negative numbers and odd ones to negative, e.g. 4 gives 2 and
        ' 3 gives -2.
        Return CLng(val >> 1) Xor (0L - CLng(val And 1UL))
    End Function

End Class
End Namespace
