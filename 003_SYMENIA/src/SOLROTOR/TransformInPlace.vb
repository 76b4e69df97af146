Imports NLog
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SYMENIAUtilities
Imports System.IO

Namespace SOLROTOR
''' <summary>
''' Converts a loaded parent model in place into one SOLROTOR child for a single slip plane and rotation.
''' The model and its data source are modified directly.
''' </summary>
Public Class TransformInPlace

    Private Shared _logger As Logger = LogManager.GetCurrentClassLogger()

    Private model As Model.LanroRenModel
    Private rotationInd As Integer
    Private outputPath As String

    ' Data read from source file
    Private ent As SlipPlane
    Private ds As SYMENIAFrontEndModelSource
    Private is3d As Boolean
    Private plane As SVCommon.Geometry.Plane3d
    Private sas As SVSFEModels.EvneRa.Common.AnalysisSettings


    Private solrotorKey As Integer


    Public Sub New(ByVal model As Model.LanroRenModel, solrotorKey As Integer, ByVal rotationInd As Integer, ByVal outputPath As String)
        Me.model = model
        Me.outputPath = outputPath
        Me.solrotorKey = solrotorKey

        Me.rotationInd = rotationInd

        ds = model.svFEModelDataSource
        sas = ds.GlobalModelSettings.SlopeAnalysisSettings
        ' is3d is captured here because Transform later overwrites SolrotorMode with Child.
        Me.is3d = (ds.SolrotorMode = SOLROTORModes.ThreeDimensional)
    End Sub

    Public Sub EnsureOutputPathExists()
        If Not String.IsNullOrEmpty(outputPath) Then
            Directory.CreateDirectory(outputPath)
        End If
    End Sub

    Public Sub Transform()
        ' Read entity
        ' Set entity properties that affect analysis
        ' Apply analysis rotation angle in 3D

        ent = ds.GetEntity(Of SlipPlane)(solrotorKey)
        If ent Is Nothing Then
            Throw New InvalidDataException("Can't find SOLROTOR entity")
        End If

        ' Ensure geoms are all present
        ent.RebuildGeometryCache()
        plane = ent.GetRotatedPlanes()(rotationInd)

        ' Zero out the BE data source if it exists
        model.svBEModelDataSource = Nothing


        ' Build geometry if not present
        If ds.CompositeTopSurface Is Nothing OrElse ds.CompositeTopSurface.Points.Count = 0 Then
            ModelGeometry.BuildMinimumModelGeomEntities(ds)
        End If

        ' Build lookup cache
        ds.RebuildEntityLookupCache()

        ' Set system type, etc.
        With ds
            .SystemType = If(Me.is3d, SYSTEM_TYPE.THREE_DIMMENSION, SYSTEM_TYPE.TWO_DIMMENSION)
            ' A fresh ChildInfo replaces any previous one, so Dirty starts False.
            .SolrotorChildInfo = New ChildInfo
            .SolrotorChildInfo.SlipEntity = ent
            .SolrotorChildInfo.Plane = Me.plane
            .SolrotorChildInfo.RotationIndex = Me.rotationInd

            .SolrotorMode = SOLROTORModes.Child
        End With

        ' Limits are copied from the chosen rotation; Transform2d may swap their sides.
        Dim limits = New SlipPlane.SlopeLimits(ent.LimitsForRotation(rotationInd))

        If is3d Then
            Transform3d(limits)

            ' Force 3d SOLROTOR into whole-volume mode
            ent.SearchMethods3d.ApplySelectedMethod(ds)
        Else
            Transform2d(limits)

            ' Force 2d SOLROTOR into whole-volume mode
            ent.SearchMethods.ApplySelectedMethod(ds)
        End If

        ' Set seed greco since the child model now contains the parent model
        ds.GlobalModelSettings.SlopeAnalysisSettings.iSeedGreco = ent.Key
    End Sub

    Private Sub Transform3d(ByVal limits As SlipPlane.SlopeLimits)
        sas.RotationEnabled = True
        sas.EnableCSD = ent.AutomaticOrientation
        sas.EnableGao = ent.AutomaticOrientation
        sas.MaxGaoIterations = ent.OrientationIterations

        ' Set analysis rotation angle with 0 as the central orientation
        Dim slipStart = plane.Point.ToVector2d()
        Dim slipEnd = ent.GetToePoint(rotationInd)

        Dim startInside = ds.PointInsideRegions(slipStart.X, slipStart.Y)
        Dim endInside = ds.PointInsideRegions(slipEnd.X, slipEnd.Y)
        If Not startInside OrElse Not endInside Then
            ' We know the slip start-end line goes through at least one region, find out which one(s)
            Dim intersectingRegionPoints = ModelGeometry.IntersectLineWithRegions(ds.OriginalRegionEntities.Select(Function(e) CType(e, GeometryNode)),
                                                                           New SVCommon.Geometry.LineSegment2d(slipStart, slipEnd))

            If Not startInside Then
                ' Start outside model, extend very slightly so that start is inside
                slipStart = intersectingRegionPoints.First()
                ' Nudged 0.001 toward the other end so the point falls inside a region rather than
                ' on its boundary.
                slipStart += (slipEnd - slipStart).Normalize() * 0.001
            End If
            If Not endInside Then
                ' End outside model, extend very slightly so that end is inside
                slipEnd = intersectingRegionPoints.Last()
                slipEnd += (slipStart - slipEnd).Normalize() * 0.001
            End If
        End If

        sas.slopeDirectionStartPoint = New SVCommon.Geometry.SIMPLE_2D_POINT_D(slipStart.X, slipStart.Y)
        sas.slopeDirectionEndPoint = New SVCommon.Geometry.SIMPLE_2D_POINT_D(slipEnd.X, slipEnd.Y)
        ' Wrapped into [0, 360). For example, an angle of -90 degrees becomes 270.
        sas.slopeDirectionAngle = (ConversionExtensions.ToDegreesFromRadians((slipEnd - slipStart).Angle()) + 360) Mod 360

        ds.SDSliceValue = slipStart.Y
        ds.SDSliceOrigin = New SVCommon.Geometry.Vector3d(slipStart.X, slipStart.Y, 0)
        sas.RotationAngles.Clear()
        sas.SetSlipDirectionFromRotationAngle()
        ds.SolrotorChildInfo.SlopeDirection = If(slipStart.X > slipEnd.X, SLOPE_DIRECTION.Right_To_Left, SLOPE_DIRECTION.Left_To_Right)
        ds.SolrotorChildInfo.RotationOrigin = slipStart

        ' Don't carve entity-based mass
        sas.CarveMassFromVolume = False
        ' Don't calculate fos map for child
        sas.EnableFosMapCalculation = False
        sas.EnableFosMapFileOutput = False
        sas.EnablePostFailureGroundSurfaceOutput = False
        sas.EnableCriticalMassShapeOutput = False

        ' Reduce limit on number of slips that can be calculated
        Dim parentNumSlips As New List(Of Integer)
        ds.SlipPlanes.FindNonGroupingEntities(parentNumSlips, Nothing)
        ' Integer-divides by the rounded natural log of the parent's slip count, at least 1. For
        ' example, 20 slips gives ln 20 ≈ 3.0, so a limit of 300 becomes 100. One or two slips
        ' leave it unchanged.
        sas.SlipOutlineCalcLimit \= Math.Max(1, CInt(Math.Log(parentNumSlips.Count)))

        ' Absolute Pathing for PWP Files
        Dim PWPic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        ' Only DAT_FILE conditions are changed, and the prefix is added on every call.
        If PWPic.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE Then
            ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICFile_New = "..\..\" & ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICFile_New
        End If
    End Sub

    Private Sub Transform2d(ByVal limits As SlipPlane.SlopeLimits)
        ' Do 2D transformation
        ' Update tension crack geometry to correspond to 2D projected slipplane
        '  - project to surface
        '  - project into vertical plane

        ' Remove slicing since it gets applied independently
        ' Switch out the search method


        If Math.Abs(plane.B) < 0.000001 Then plane.B = -0.000001


        ' The plane's trace in XY is y = slope * x + intercept, which defines the vertical
        ' section.
        Dim slope = -plane.A / plane.B
        Dim intercept = plane.GetY(0, 0)

        ' Reverse direction of vertical plane if normal cancels out
        Dim vertPlaneDir = New SVCommon.Geometry.Vector3d(-slope, 1, 0).Normalize()
        Dim sd = ent.SlopeDirection
        ' if either normal is not >1 or they aren't equal or opposite, the slope spin in the 3D to 2D view will be off.
        If (plane.Normal + vertPlaneDir).LengthXY() < 0.000001 Then
            plane.Normal.MultiplyBy(-1)
            limits.LeftWidth.SwapWith(limits.RightWidth)
            sd = If(sd = SLOPE_DIRECTION.Left_To_Right, SLOPE_DIRECTION.Right_To_Left, SLOPE_DIRECTION.Left_To_Right)
        End If


        ds.SolrotorChildInfo.Plane = plane
        ds.SolrotorChildInfo.Point2d = (plane.GetTransformToLocalCoords() * plane.Point).ToVector2d()


        ConvertFromLegacy.UpdateTensionCrack_3D_Entities(ds, Nothing)
        Dim arrPtIn As New ArrayList
        SVSFEModels.GeneralCode.Convert_SystemType(Me.model, CREATEAS.THREED_VERTICALSLICE_TO_2D, slope, intercept, 2, arrPtIn, outputPath,
                                                   Me.ds.GlobalModelSettings.SolrotorSettings.SliceByColumns, True)
        ' Uses the direction corrected by the flip above, not ent.SlopeDirection as stored.
        sas.SlipSurfaceDirection = sd

        ' Set slope limits 
        SetSlopeLimits(limits)
    End Sub

    Private Sub SetSlopeLimits(ByVal specLimits As SlipPlane.SlopeLimits)
        ' Modified version of SlopeLimitEditor.GetHorizVertMemreyFromSaveDataStructure
        ' Set the 2d slope limits of the SOLROTOR child based on the 3d coordinates
        With ds.slpSlope2D.SlopeLimit
            .blnUseDefaults = False

            .blnUseSecondLimit = ent.UseSecondarySlopeLimits

            ' Calculate slope limits in model coordinate space
            Dim normal2d = New SVCommon.Geometry.Vector3d(plane.Normal)
            ' A 90-degree turn about Z gives the horizontal in-plane direction along which the
            ' left and right widths are measured.
            normal2d.RotateZ(90)
            Dim xform = plane.GetTransformToLocalCoords()

            Dim leftWidthVec = normal2d * specLimits.LeftWidth
            Dim rightWidthVec = normal2d * specLimits.RightWidth
            Dim leftPoint = plane.Point - leftWidthVec
            Dim rightPoint = plane.Point + rightWidthVec
            Dim localLeftPt = xform * leftPoint
            Dim localRightPt = xform * rightPoint

            .PtLeftUpper.X = localLeftPt.X
            .PtLeftUpper.Y = localLeftPt.Y
            .PtRightUpper.X = localRightPt.X
            .PtRightUpper.Y = localRightPt.Y

            .firstPtL = .PtLeftUpper
            If ent.UseSecondarySlopeLimits Then
                ' Secondary limits split the range at the plane point with a 0.002 gap. For
                ' example, local X 50 gives a first range ending at 49.999 and a second starting
                ' at 50.001.
                Dim localSliceIntersect = xform * plane.Point
                .firstPtR.X = localSliceIntersect.X - 0.001
                .firstPtR.Y = localSliceIntersect.Y
                .SecondPtL.X = localSliceIntersect.X + 0.001
                .SecondPtL.Y = localSliceIntersect.Y
                .SecondPtR = .PtRightUpper
            Else
                .firstPtR = .PtRightUpper
            End If
        End With

        SVSFEModels.EvneRa.Common.SlopeLimit.ValidateSlopeLimitData(ds, False)
    End Sub
End Class
End Namespace
