' Writes a triangle list as a binary STL: an 80-byte header, a 32-bit triangle count, then one
' 50-byte record per triangle holding a zero normal, three single-precision vertices and a zero
' attribute word. Callers fill Vertices, three consecutive entries per triangle, and Header, then
' call either public Write overload; both pass a BinaryWriter to the private Write. Progress and
' completion are reported through events. Another thread can stop the export by setting Abort,
' which the loop checks before each triangle. Changes to Header or Vertices mark the object
' unsaved for NeedsSaving.
Imports SYMENIA.CalroTec.Geometry
Imports System.Globalization
Imports System.IO
Imports System.Threading

Namespace CalroTec.Exporters

    <Serializable()> _
    Public Class ExportSTLFile

#Region "-Data Members-"

        ''' <summary>
        ''' Raised with 0 at the start, then whenever the whole-number percentage changes or more
        ''' than half a second has passed; the loop itself never raises 100.
        ''' </summary>
        Public Event ExportProgress(ByVal percent As Integer)
        ''' <summary>
        ''' Receives False when the write threw, was aborted, or stopped before the end of the
        ''' triangle loop.
        ''' </summary>
        Public Event ExportComplete(ByVal success As Boolean)

        Private _notSaved As Boolean = True         ' True if file needs saving.
        Private _abort As Boolean = False

        Private _header As String = ""
        ''' <summary>
        ''' Three consecutive vertices make one triangle; if the count is not a multiple of three,
        ''' the trailing one or two vertices are not written.
        ''' </summary>
        Private _vertices As New Polygon3d()

        Private _includeWatermark As Boolean = False

#End Region

#Region "-Propeties-"

        ''' <summary>
        ''' The memory barriers make a value set on one thread visible to the thread running the
        ''' triangle loop.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Dim aborted As Boolean = _abort
                Thread.MemoryBarrier()
                Return aborted
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property Header() As String
            Get
                Return _header
            End Get
            Set(ByVal Value As String)
                _header = Value
                _notSaved = True
            End Set
        End Property

        Public Property Vertices() As Polygon3d
            Get
                Return _vertices
            End Get
            Set(ByVal Value As Polygon3d)
                _vertices = Value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Setting this does not mark the object unsaved, unlike Header and Vertices.
        ''' </summary>
        Public Property IncludeWatermark() As Boolean
            Get
                Return _includeWatermark
            End Get
            Set(ByVal value As Boolean)
                _includeWatermark = value
            End Set
        End Property

#End Region

#Region "-Methods-"

        Public Function BoundingBox() As BoundingBox3d
            Return New BoundingBox3d(Vertices)
        End Function

        Public Function DefaultScaleZ() As Integer
            Dim bb As BoundingBox3d = BoundingBox()
            ' The smaller horizontal extent divided by the height, times 0.3, is passed through
            ' nicenum, and the result is never less than 1.
            Return Math.Max(CInt(Algorithms.Miscellaneous.nicenum((Math.Min(bb.DeltaX, bb.DeltaY) / bb.DeltaZ) * 0.3, False)), 1)
        End Function

        Public Function NeedsSaving() As Boolean

            If _vertices.NeedsSaving = True Then Return True

            Return _notSaved

        End Function

        Protected Sub MarkAsSaved()

            _vertices.MarkAsSaved()
            _notSaved = False

        End Sub

        Protected Sub MemberCopy(ByVal obj As Object)
            Dim other As ExportSTLFile = DirectCast(obj, ExportSTLFile)

            ' copy member data
            _abort = other._abort
            _header = other._header

            ' Gives this object its own Polygon3d instance built from the other's rather than
            ' sharing the reference; _includeWatermark and _notSaved are not copied.
            _vertices = New Polygon3d(other._vertices)

        End Sub

        Public Sub Validate()
            _vertices.Validate()
        End Sub

        Public Sub Write(ByVal data As MemoryStream)
            ' Closing the BinaryWriter at the end of the export also closes this MemoryStream.
            Dim path As New BinaryWriter(data)
            Write(path)
        End Sub 'Write

        Public Sub Write(ByVal filename As String)
            Dim path As New BinaryWriter(New FileStream(filename, FileMode.Create, FileAccess.Write))
            ' A write that throws removes the partly written file before the exception propagates;
            ' an aborted write returns normally and its file is removed below.
            Try
                Write(path)
            Catch
                If File.Exists(filename) Then File.Delete(filename)
                Throw
            End Try

            If Abort = True Then
                If File.Exists(filename) Then File.Delete(filename)
            End If
        End Sub 'Write

        Private Sub Write(ByVal bw As BinaryWriter)
            Dim curCulture As CultureInfo = Nothing
            Dim completed As Boolean = False
            Try
                ' Clears any earlier abort request, so Abort only has an effect when it is set
                ' while this call is running.
                Abort = False

                RaiseEvent ExportProgress(0)

                curCulture = CultureInfo.CurrentCulture
                Dim backupCulture As CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                backupCulture.NumberFormat = New NumberFormatInfo
                Threading.Thread.CurrentThread.CurrentCulture = backupCulture

                Validate()

                ' The header is padded with spaces or cut to 80 characters. The chars are written
                ' as ASCII bytes, so the header is always exactly 80 bytes.
                Dim Buf(79) As Char
                Dim i As Integer
                For i = 0 To 79
                    Buf(i) = " "c
                Next i
                ' A 100-character header keeps its first 80 characters; a 10-character header
                ' fills positions 0 to 9, and spaces fill the other 70.
                Array.Copy(Header.ToCharArray, Buf, Math.Min(80, Header.Length))

                ' Add the watermark
                If _includeWatermark = True Then
                    Dim watermark As String = "NONCOMMERCIAL"
                    ' The 13-character mark overwrites positions 67 to 79 and replaces the tail of
                    ' a long header.
                    Array.Copy(watermark.ToCharArray, 0, Buf, 80 - watermark.Length, watermark.Length)
                End If

                ' ASCII encoding turns non-ASCII characters into '?', so the header stays exactly
                ' one byte per character.
                bw.Write(System.Text.Encoding.ASCII.GetBytes(Buf))

                ' Integer division drops leftover vertices; for example, 10 vertices give 3
                ' triangles and a file of 80 + 4 + 3 × 50 = 234 bytes.
                Dim triCount As Integer = Vertices.Count \ 3

                ' The Int32 is written as four little-endian bytes and fills the count field.
                bw.Write(triCount)

                Dim progressCurrentTime As Date = Date.Now
                Dim progressCurrentValue As Integer = 0

                For i = 0 To triCount - 1

                    ' Leaving here still runs Finally, and because completed stays False,
                    ' ExportComplete receives False.
                    If Abort = True Then Exit Sub

                    ' For example, i = 50 and triCount = 200 give 25.
                    Dim curPercent As Integer = CInt(100 * CDbl(i) / CDbl(triCount))

                    If progressCurrentValue <> curPercent OrElse Date.Now.Subtract(progressCurrentTime).TotalMilliseconds > 500 Then

                        progressCurrentTime = Date.Now
                        progressCurrentValue = curPercent
                        RaiseEvent ExportProgress(progressCurrentValue)

                    End If

                    ' empty normal
                    bw.Write(0.0F)
                    bw.Write(0.0F)
                    bw.Write(0.0F)

                    ' Coordinates are narrowed to single precision, so digits beyond float
                    ' precision are lost.
                    For j As Integer = 0 To 2
                        Dim vertex As Vector3d = Vertices.Item(i * 3 + j)
                        bw.Write(CSng(vertex.X))
                        bw.Write(CSng(vertex.Y))
                        bw.Write(CSng(vertex.Z))
                    Next

                    'unused ushort
                    bw.Write(CType(0, UInt16))

                Next

                ' This is set only after every triangle has been written.
                completed = True

            Finally
                If bw IsNot Nothing Then
                    bw.Close()
                End If

                ' restore the original CultureInfo
                If curCulture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = curCulture
                RaiseEvent ExportComplete(completed AndAlso Not Abort)
            End Try

        End Sub 'Write

#End Region

    End Class


End Namespace
