' Reads block rows from the CSV into CsvProxy records and builds a string-labelled block model
' from them. Each row's centroid is either rotated back by the entity's angle or rounded, and its
' box is merged into a bounding box. If every row shares the first row's size within 0.01, a
' RegularCategoricalBlockModel grid is built from the bounds, otherwise a CategoricalBlockModel.
' Rows are changed in place before blocks are created, so the blocks carry the rotated or rounded
' values.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers

Namespace Model.BlockModel

''' <summary>
''' One CSV row; each attribute ties a field to an import column with its display name and
''' description.
''' </summary>
Public Class CsvProxy
    <CsvImportField("PosX", FriendlyName:="Centroid X", Description:="Centroid X Coordinate", Ordered:=True)>
    Public cX As Double
    <CsvImportField("PosY", FriendlyName:="Centroid Y", Description:="Centroid Y Coordinate", Ordered:=True)>
    Public cY As Double
    <CsvImportField("PosZ", FriendlyName:="Centroid Z", Description:="Centroid Z Coordinate", Ordered:=True)>
    Public cZ As Double
    <CsvImportField("SizeX", FriendlyName:="Size X", Description:="Block Size X", Ordered:=True)>
    Public sX As Double
    <CsvImportField("SizeY", FriendlyName:="Size Y", Description:="Block Size Y", Ordered:=True)>
    Public sY As Double
    <CsvImportField("SizeZ", FriendlyName:="Size Z", Description:="Block Size Z", Ordered:=True)>
    Public sZ As Double
    <CsvImportField("Material", FriendlyName:="Material", Description:="Name of material assigned to block")>
    Public Material As String
End Class

Public Class CsvLoader
    Dim ent As BlockModelEnt

    Public Sub New(ent As BlockModelEnt)
        Me.ent = ent
    End Sub

    Public Function Load(enableQueries As Boolean) As IBlockModel(Of String)
        Dim blockGenCsv As New GenericCsv(Of CsvProxy)(ent.CsvPath, ent.CsvConfig)
        ' An empty CSV yields Nothing, which CachedLoader.Load then returns.
        If blockGenCsv.Data.Count = 0 Then
            Return Nothing
        End If

        ' Negated so the rotation below turns points back by RotationAngle; e.g. 90 degrees gives
        ' cos 0 and sin -1, taking centroid (1, 0) to (0, 1).
        Dim rotD As Double = -ent.RotationAngle.ToRadiansFromDegrees()
        Dim cosD As Double = Math.Cos(rotD)
        Dim sinD As Double = Math.Sin(rotD)

        Dim bounds As New BoundingBox3d()
        ' Taken from the first row before any rounding; every row's size is compared against it.
        Dim cellSize As New Vec3(blockGenCsv.Data(0).sX, blockGenCsv.Data(0).sY, blockGenCsv.Data(0).sZ)
        Dim categoricalSized As Boolean = False

        For Each b As CsvProxy In blockGenCsv.Data
            Dim cPt = New Vec3(b.cX, b.cY, b.cZ)
            If ent.LocalRotation Then
                ' Undo a rotation from the CSV: If it was rotated clockwise, rotate CCW by ent.RotationAngle
                Dim ox = b.cX
                ' The original X is saved in ox because cX is overwritten before cY is computed;
                ' this branch rotates only X and Y and does no rounding.
                b.cX = b.cX * cosD + b.cY * sinD
                b.cY = b.cY * cosD - ox * sinD
            Else
                ' Round because some precision will have been sacrificed writing to CSV
                b.cX = b.cX.RoundToGeoDec
                b.cY = b.cY.RoundToGeoDec
                b.cZ = b.cZ.RoundToGeoDec
                b.sX = b.sX.RoundToGeoDec
                b.sY = b.sY.RoundToGeoDec
                b.sZ = b.sZ.RoundToGeoDec
            End If
            ' Both opposite corners of each block are merged, so the bounds cover whole blocks
            ' rather than just centroids.
            bounds.Combine(b.cX - b.sX / 2, b.cY - b.sY / 2, b.cZ - b.sZ / 2)
            bounds.Combine(b.cX + b.sX / 2, b.cY + b.sY / 2, b.cZ + b.sZ / 2)

            ' AndAlso binds tighter than OrElse, but since the flag only ever changes to True, it
            ' ends True once any row differs from the first row's size by more than 0.01 on any
            ' axis.
            If Not categoricalSized AndAlso Not cellSize.X.IsWithinTolerance(b.sX, 0.01) OrElse
               (Not cellSize.Y.IsWithinTolerance(b.sY, 0.01) OrElse Not cellSize.Z.IsWithinTolerance(b.sZ, 0.01)) Then
                categoricalSized = True
            End If
        Next

        Dim bm As IBlockModel(Of String) = Nothing
        If categoricalSized Then
            bm = New CategoricalBlockModel(Of String)(enableQueries)
        Else
            ' Grid counts are extent over cell size, rounded by CInt; e.g. an X span of 50 with
            ' cell size 5 gives 10 blocks.
            Dim nBlocksX As Integer = CInt(bounds.DeltaX / cellSize.X)
            Dim nBlocksY As Integer = CInt(bounds.DeltaY / cellSize.Y)
            Dim nBlocksZ As Integer = CInt(bounds.DeltaZ / cellSize.Z)
            bm = New RegularCategoricalBlockModel(Of String)(nBlocksX, nBlocksY, nBlocksZ, bounds.MinimumPoint.ToVec3(),
                                                             cellSize)
        End If
        ' Material becomes each block's data, and InBounds stays False.
        bm.AddBlocks(blockGenCsv.Data.Select(Function(block) New Block(Of String) With {
                                                     .Center = New Vec3(block.cX, block.cY, block.cZ),
                                                     .Size = New Vec3(block.sX, block.sY, block.sZ),
                                                     .Data = block.Material
                                                 }))
        Return bm
    End Function
End Class
End Namespace
