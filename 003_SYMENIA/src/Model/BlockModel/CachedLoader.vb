' Loads a block model of string-labelled blocks, reusing a binary cache file beside the CSV while
' it still matches that CSV. Load sets the paths and tries TryLoadCached; on a miss it runs
' CsvLoader and writes a new cache through MakeCache. The cache holds an uncompressed Int16
' version and the CSV's MD5 hash, then an LZ4-compressed body whose first byte picks the
' regular-grid layout (1) or the general layout (0). Each Read method must consume fields in
' exactly the order its matching Write method emits them, and both sides share the csvChecksum
' field.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports NLog
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry

Namespace Model.BlockModel
Public Class CachedLoader
    Private ReadOnly ent As BlockModelEnt
    Private csvPath As String
    Private cachePath As String
    Private enableQueries As Boolean
    ''' <summary>
    ''' MD5 of the CSV file, filled by FindCsvChecksum and used both to check a cache header and to
    ''' write one.
    ''' </summary>
    Private csvChecksum As Byte()

    ''' <summary>
    ''' Written first in every cache file; a file holding any other value is ignored and rebuilt
    ''' from the CSV, so old files are only invalidated by a layout change if this value changes
    ''' too.
    ''' </summary>
    Private Const VERSION As Short = 0

    Dim logger As Logger = LogManager.GetCurrentClassLogger()

    Public Sub New(ent As BlockModelEnt)
        Me.ent = ent
    End Sub

    Public Function Load(enableQueries As Boolean, Optional forceCsvReload As Boolean = False) As IBlockModel(Of String)
        Me.enableQueries = enableQueries

        Me.csvPath = ent.CsvPath

        Dim dir As String = Path.GetDirectoryName(Me.csvPath)
        Dim fileName As String = Path.GetFileNameWithoutExtension(Me.csvPath)
        ' The cache sits in the CSV's folder under the same base name, e.g. blocks.csv gives
        ' blocks.svbm.
        Me.cachePath = Path.Combine(dir, fileName + ".svbm")

        ' forceCsvReload skips reading the cache but still falls through to rebuilding and
        ' overwriting it.
        Dim cached = If(forceCsvReload, Nothing, TryLoadCached())
        If cached IsNot Nothing Then
            Return cached
        Else
            Dim csvLoader As New CsvLoader(ent)
            Dim newBm = csvLoader.Load(enableQueries)
            logger.Debug($"Building cache for block model {fileName}")
            ' An IO error while writing the cache is logged and the model loaded from the CSV is
            ' still returned.
            Try
                MakeCache(newBm)
            Catch ex As Exception
                logger.Warn(ex, "Error while writing block model cache")
            End Try
            Return newBm
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the file is absent, the version or checksum differs, or any read
    ''' throws; Load treats each of these as a cache miss.
    ''' </summary>
    Private Function TryLoadCached() As IBlockModel(Of String)
        If Not IO.File.Exists(Me.cachePath) Then
            Return Nothing
        End If

        FindCsvChecksum() ' We will compare this checksum with the one in the file

        Try
            Using cacheBlockModelFs As New FileStream(Me.cachePath, FileMode.Open, FileAccess.Read)
                ' leaveOpen is True so disposing this header reader keeps the FileStream open,
                ' positioned just past the checksum, for the LZ4 stream below.
                Using cacheReader As New BinaryReader(cacheBlockModelFs, Encoding.UTF8, True)
                ' Read header and compare checksum
                Dim cacheVersion As Int16 = cacheReader.ReadInt16
                If cacheVersion <> VERSION Then Return Nothing

                ' Reads as many bytes as the current hash has (16 for MD5); a short or different
                ' sequence fails the comparison.
                Dim cachedChecksum As Byte() = cacheReader.ReadBytes(Me.csvChecksum.Length)
                If Not Me.csvChecksum.SequenceEqual(cachedChecksum) Then Return Nothing
            End Using

            ' IsolateInnerStream keeps the decompressor's disposal apart from the file stream,
            ' which the outer Using closes.
            Using decompStream As New LZ4.LZ4Stream(cacheBlockModelFs,
                                                        LZ4.LZ4StreamMode.Decompress,
                                                        LZ4.LZ4StreamFlags.IsolateInnerStream,
                                                        1024 * 1024)
                Using reader As New BinaryReader(decompStream, Encoding.UTF8, True)
                    ' 1 selects the layout written by WriteRegularCategoricalCache; any other
                    ' value is read as the general layout.
                    Dim isRegular As Byte = reader.ReadByte()
                    If isRegular = 1 Then
                        Return ReadRegularCategoricalCache(reader)
                    Else
                        Return ReadCategoricalCache(reader)
                    End If
                End Using
            End Using
            End Using
        Catch ex As Exception
            logger.Warn(ex, "Error while reading block model cache")
            Return Nothing
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''
    ' Find checksum
    '''''''''''''''''''''''''''''''''''
    Private Sub FindCsvChecksum()
        ' Hashes the CSV only when no checksum is held yet, so later calls on the same instance
        ' reuse the stored value.
        If Me.csvChecksum.IsNullOrEmpty() Then
            Using md5 As MD5 = MD5.Create()
                Using stream As New FileStream(Me.csvPath, FileMode.Open, FileAccess.Read)
                    Me.csvChecksum = md5.ComputeHash(stream)
                End Using
            End Using
        End If
    End Sub

    '''''''''''''''''''''''''''''''''''
    ' Read from cache
    '''''''''''''''''''''''''''''''''''

    Private Function ReadCategoricalCache(reader As BinaryReader) As IBlockModel(Of String)
        ' Read blocks
        Dim blockCount As Integer = reader.ReadInt32()
        ' With blockCount 0 this makes an empty array and the loop does not run, giving a model
        ' with no blocks.
        Dim blocks = New Block(Of String)(blockCount - 1) {}
        For i As Integer = 0 To blockCount - 1
            Dim block As New Block(Of String)
            ' Per block: center X, Y, Z, size X, Y, Z, then a length-prefixed UTF-8 string,
            ' mirroring WriteCategoricalCache; InBounds is not stored.
            block.Center = New Vec3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())
            block.Size = New Vec3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())
            block.Data = reader.ReadString()
            blocks(i) = block
        Next
        Dim bm = New CategoricalBlockModel(Of String)(Me.enableQueries) With {.MergeBlocks = False}
        bm.AddBlocks(blocks)
        Return bm
    End Function

    Private Function ReadRegularCategoricalCache(reader As BinaryReader) As IBlockModel(Of String)
        ' Read headers
        Dim minPoint As New Vec3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())
        ' Header order is minimum corner, block size, then block counts per axis, mirroring
        ' WriteRegularCategoricalCache.
        Dim size As New Vec3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())
        Dim nBlocksX As Integer = reader.ReadInt32()
        Dim nBlocksY As Integer = reader.ReadInt32()
        Dim nBlocksZ As Integer = reader.ReadInt32()

        ' Read blocks
        Dim blockCount As Integer = reader.ReadInt32()
        Dim blocks = New Block(Of String)(blockCount - 1) {}
        For i As Integer = 0 To blockCount - 1
            Dim block As New Block(Of String)
            block.Center = New Vec3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())
            ' Every block takes the single header size, since this layout stores only a center and
            ' data per block.
            block.Size = size
            block.Data = reader.ReadString()
            blocks(i) = block
        Next
        Dim bm = New RegularCategoricalBlockModel(Of String)(nBlocksX, nBlocksY, nBlocksZ, minPoint, size)
        bm.AddBlocks(blocks)
        Return bm
    End Function

    '''''''''''''''''''''''''''''''''''
    ' Build cache
    '''''''''''''''''''''''''''''''''''

    Private Sub MakeCache(bm As IBlockModel(Of String))
        FindCsvChecksum()

        ' FileMode.Create replaces any existing cache file.
        Using cacheBlockModelFs As New FileStream(Me.cachePath, FileMode.Create)

            ' leaveOpen keeps the file open after this header writer is disposed, so the
            ' compressed body follows the version and checksum in the same file.
            Using writer As New BinaryWriter(cacheBlockModelFs, Encoding.UTF8, True)
                writer.Write(VERSION)
                writer.Write(Me.csvChecksum)
            End Using
            Using compStream As New LZ4.LZ4Stream(cacheBlockModelFs,
                                                    LZ4.LZ4StreamMode.Compress,
                                                    LZ4.LZ4StreamFlags.IsolateInnerStream,
                                                    4 * 1024 * 1024)
                Using writer As New BinaryWriter(compStream, Encoding.UTF8, True)
                    ' Only these two model types are serialised; any other type leaves the header
                    ' with no body data written.
                    If TypeOf bm Is CategoricalBlockModel(Of String) Then
                        WriteCategoricalCache(CType(bm, CategoricalBlockModel(Of String)), writer)

                    ElseIf TypeOf bm Is RegularCategoricalBlockModel(Of String) Then
                        WriteRegularCategoricalCache(CType(bm, RegularCategoricalBlockModel(Of String)), writer)
                    End If
                End Using
            End Using
        End Using
    End Sub

    Private Sub WriteCategoricalCache(bm As CategoricalBlockModel(Of String), writer As BinaryWriter)
        ' Header
        writer.Write(CByte(0))

        ' Write blocks
        Dim blocks = bm.GetAllBlocks().ToArray()
        ' The count precedes the blocks so ReadCategoricalCache can size its array before reading
        ' them.
        writer.Write(blocks.Length)
        For i As Integer = 0 To blocks.Length - 1
            Dim block = blocks(i)
            writer.Write(block.Center.X)
            writer.Write(block.Center.Y)
            writer.Write(block.Center.Z)
            writer.Write(block.Size.X)
            writer.Write(block.Size.Y)
            writer.Write(block.Size.Z)
            writer.Write(block.Data)
        Next
    End Sub

    Private Sub WriteRegularCategoricalCache(bm As RegularCategoricalBlockModel(Of String), writer As BinaryWriter)
        ' Header
        writer.Write(CByte(1))
        ' Block model properties
        Dim bounds As BoundingBox3d = bm.GetBoundingBox()
        ' Stored once and applied to every block on read.
        Dim size As Vec3 = bm.RegularBlockSize
        writer.Write(bounds.MinX)
        writer.Write(bounds.MinY)
        writer.Write(bounds.MinZ)
        writer.Write(size.X)
        writer.Write(size.Y)
        writer.Write(size.Z)
        ' Counts are bounding-box extent over block size, rounded to the nearest integer by CInt;
        ' e.g. DeltaX 100 with size 10 gives 10, and 99.9996 also gives 10.
        writer.Write(CInt(bounds.DeltaX / size.X))
        writer.Write(CInt(bounds.DeltaY / size.Y))
        writer.Write(CInt(bounds.DeltaZ / size.Z))

        ' Write blocks
        Dim blocks = bm.GetAllBlocks().ToArray()
        writer.Write(blocks.Length)
        For i As Integer = 0 To blocks.Length - 1
            Dim block = blocks(i)
            writer.Write(block.Center.X)
            writer.Write(block.Center.Y)
            writer.Write(block.Center.Z)
            ' Don't write block size, stored once in file
            writer.Write(block.Data)
        Next
    End Sub
End Class
End Namespace
