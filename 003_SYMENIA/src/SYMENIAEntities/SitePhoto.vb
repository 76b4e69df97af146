' Stores a georeferenced site photo: an image file, its pixel size, mirroring flags, an elevation
' and two control points that each pair a photo coordinate with a world coordinate. WorldFromPhoto
' solves a rotation, uniform scale and shift from those two pairs on every call, and the four
' corner properties use it so RebuildGeometryCache can box the photo at its elevation. Control
' points come from callers, from a GeoTIFF header or from a sidecar world file. Both loaders and
' ValidateImageCoordinates read _imageWidth and _imageHeight, so CalculateImageDimensions should
' run before them. Photo Y grows upward: row 0 is the bottom edge.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers

Namespace SYMENIAEntities
    <Serializable()>
    Public Class SitePhoto
        Inherits EntityBase
        Implements SYMENIA.CalroTec.Extensions.CloneExtensions.IDeepCopy

        Public Const TypeName As String = "Site Photo"
        Public Const TypeNamePlural As String = "Site Photos"

        ''' <summary>
        ''' Used as the Z of all four bounding-box corners in RebuildGeometryCache.
        ''' </summary>
        Private _elevation As Double = 0.0
        Private _alpha As Double = 1.0
        Private _fileName As String = ""
        ''' <summary>
        ''' The four world and four photo values form control point 1 and control point 2; NaN means
        ''' the value has not been set by a caller or a loader.
        ''' </summary>
        Private _worldX1 As Double = Double.NaN
        Private _worldX2 As Double = Double.NaN
        Private _worldY1 As Double = Double.NaN
        Private _worldY2 As Double = Double.NaN
        Private _photoX1 As Double = Double.NaN
        Private _photoY1 As Double = Double.NaN
        Private _photoX2 As Double = Double.NaN
        Private _photoY2 As Double = Double.NaN
        ''' <summary>
        ''' Pixel size; zero until CalculateImageDimensions or the setters fill it, and a zero size
        ''' stops RebuildGeometryCache from building a box.
        ''' </summary>
        Private _imageWidth As Integer
        Private _imageHeight As Integer
        Private _imageMirrorX As Boolean = False
        Private _imageMirrorY As Boolean = False


        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Integer, ByVal name As String)
            MyBase.New(key, name)
        End Sub

        ''' <summary>
        ''' Builds a blank instance and copies every field through MemberCopy; DeepCopy returns this
        ''' result as well.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim copy As New SitePhoto()
            copy.MemberCopy(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Models world = (a·x − b·y + c, b·x + a·y + d) and fills the 4×4 system with one row per
        ''' equation of the two control points, so the unknowns are (a, b, c, d). Its determinant
        ''' reduces to ±(Δx² + Δy²) of the two photo points, so the system is singular only when
        ''' those points coincide.
        ''' </summary>
        Private ReadOnly Property WorldFromPhoto(ByVal photoX As Double, ByVal photoY As Double) As Vector2d
            Get
                Dim transform As Matrix4d = New Matrix4d(_photoX1, -_photoY1, 1.0, 0.0, _photoY1, _photoX1, 0.0, 1.0, _photoX2, -_photoY2, 1.0, 0.0, _photoY2, _photoX2, 0.0, 1.0)

                ' With coinciding photo points nothing can be solved, and the NaN pair reports
                ' that to the corner properties.
                If (Not transform.TryInvert()) Then
                    Return New Vector2d(Double.NaN, Double.NaN)
                End If

                ' Example: photo (0,0)→world (10,20) and photo (1,0)→world (12,20) give a=2, b=0,
                ' c=10, d=20.
                Dim unknowns As Vector4d = transform * New Vector4d(_worldX1, _worldY1, _worldX2, _worldY2)

                ' Continuing the example, photo (3,4) maps to (2·3 − 0 + 10, 0 + 2·4 + 20) = (16,
                ' 28).
                Return New Vector2d(unknowns.X * photoX - unknowns.Y * photoY + unknowns.Z, unknowns.Y * photoX + unknowns.X * photoY + unknowns.W)
            End Get
        End Property

        ''' <summary>
        ''' Top is y = ImageHeight because photo Y runs upward. Each corner solves the system again,
        ''' and the corners use the full width and height, not the W−1 and H−1 used by the loaders.
        ''' </summary>
        Public ReadOnly Property TopLeft() As Vector2d
            Get
                Return WorldFromPhoto(0.0, ImageHeight)
            End Get
        End Property

        Public ReadOnly Property TopRight() As Vector2d
            Get
                Return WorldFromPhoto(ImageWidth, ImageHeight)
            End Get
        End Property

        Public ReadOnly Property BottomLeft() As Vector2d
            Get
                Return WorldFromPhoto(0.0, 0.0)
            End Get
        End Property

        Public ReadOnly Property BottomRight() As Vector2d
            Get
                Return WorldFromPhoto(ImageWidth, 0.0)
            End Get
        End Property

        <Xml.Serialization.XmlAttributeAttribute()>
        Public Property ImageWidth() As Integer
            Get
                Return _imageWidth
            End Get
            Set(ByVal value As Integer)
                ' Like every setter here, it marks the entity as needing saving only when the
                ' value actually changes.
                If (_imageWidth <> value) Then
                    _imageWidth = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttributeAttribute()>
        Public Property ImageHeight() As Integer
            Get
                Return _imageHeight
            End Get
            Set(ByVal value As Integer)
                If (_imageHeight <> value) Then
                    _imageHeight = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return TypeName
            End Get
        End Property

        <Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        <Xml.Serialization.XmlAttributeAttribute()>
        Public Property Elevation() As Double
            Get
                Return _elevation
            End Get
            Set(ByVal value As Double)
                If (_elevation <> value) Then
                    _elevation = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttributeAttribute()>
        Public Property Alpha() As Double
            Get
                Return _alpha
            End Get
            Set(ByVal value As Double)
                If (_alpha <> value) Then
                    _alpha = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttributeAttribute()>
        Public Property FileName() As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                ' VB's string <> treats Nothing and "" as equal, so switching between them does
                ' not mark the entity as needing saving.
                If (_fileName <> value) Then
                    _fileName = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property ImageMirrorX() As Boolean
            Get
                Return _imageMirrorX
            End Get
            Set(value As Boolean)
                If (value <> _imageMirrorX) Then
                    _imageMirrorX = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute()>
        Public Property ImageMirrorY() As Boolean
            Get
                Return _imageMirrorY
            End Get
            Set(value As Boolean)
                If (value <> _imageMirrorY) Then
                    _imageMirrorY = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The world and photo properties have no XML attribute, so XmlSerializer writes them as
        ''' elements rather than attributes.
        ''' </summary>
        Public Property WorldX1() As Double
            Get
                Return _worldX1
            End Get
            Set(ByVal value As Double)
                ' NaN <> NaN is True, so assigning NaN to a field that is already NaN still marks
                ' the entity as needing saving.
                If (_worldX1 <> value) Then
                    _worldX1 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property WorldY1() As Double
            Get
                Return _worldY1
            End Get
            Set(ByVal value As Double)
                If (_worldY1 <> value) Then
                    _worldY1 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property WorldX2() As Double
            Get
                Return _worldX2
            End Get
            Set(ByVal value As Double)
                If (_worldX2 <> value) Then
                    _worldX2 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property WorldY2() As Double
            Get
                Return _worldY2
            End Get
            Set(ByVal value As Double)
                If (_worldY2 <> value) Then
                    _worldY2 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property PhotoX1() As Double
            Get
                Return _photoX1
            End Get
            Set(ByVal value As Double)
                If (_photoX1 <> value) Then
                    _photoX1 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property PhotoY1() As Double
            Get
                Return _photoY1
            End Get
            Set(ByVal value As Double)
                If (_photoY1 <> value) Then
                    _photoY1 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property PhotoX2() As Double
            Get
                Return _photoX2
            End Get
            Set(ByVal value As Double)
                If (_photoX2 <> value) Then
                    _photoX2 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property PhotoY2() As Double
            Get
                Return _photoY2
            End Get
            Set(ByVal value As Double)
                If (_photoY2 <> value) Then
                    _photoY2 = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns a new image that the caller must dispose. Image.FromFile keeps the file open for
        ''' the image's lifetime and throws if the file is missing or is not a readable image.
        ''' </summary>
        Public Function LoadFromFile() As Drawing.Image
            Dim resultImage As Drawing.Image = Drawing.Image.FromFile(_fileName)

            If (_imageMirrorX) Then
                resultImage.RotateFlip(Drawing.RotateFlipType.RotateNoneFlipX)
            End If
            If (_imageMirrorY) Then
                ' Rotate180FlipX equals a vertical flip, so when both flags are set the two flips
                ' together give a 180° rotation.
                resultImage.RotateFlip(Drawing.RotateFlipType.Rotate180FlipX)
            End If
            Return resultImage

        End Function

        ''' <summary>
        ''' Writes the pixel size straight into the fields and does not call MarkAsNeedingSaving.
        ''' </summary>
        Public Sub CalculateImageDimensions()
            ' The reset comes first, so an empty file name leaves 0×0 and RebuildGeometryCache
            ' then clears the box.
            _imageWidth = 0
            _imageHeight = 0

            If (Not String.IsNullOrEmpty(_fileName)) Then
                ' Using disposes the image right away, which releases the file lock taken by
                ' FromFile.
                Using resultImage As Drawing.Image = Drawing.Image.FromFile(_fileName)
                    If (resultImage IsNot Nothing) Then
                        _imageWidth = resultImage.Width
                        _imageHeight = resultImage.Height
                    End If
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Fills both control points from georeferencing stored with the image. A GeoTIFF header
        ''' wins for .tif and .tiff; otherwise it reads a sidecar world file with the same folder
        ''' and base name. On any failure it returns and leaves the points as they were.
        ''' </summary>
        Public Sub TryLoadWorldFile()
            If (Not String.IsNullOrEmpty(_fileName)) Then
                Dim extension As String = IO.Path.GetExtension(_fileName).ToLower()

                ' A TIFF without a usable header falls through to its .tfw sidecar.
                If (extension = ".tif" OrElse extension = ".tiff") Then
                    If (TryLoadTransformFromGeoTiff()) Then
                        Return
                    End If
                End If

                Dim worldFileName As String = IO.Path.GetDirectoryName(_fileName) & "\" & IO.Path.GetFileNameWithoutExtension(_fileName)

                Select Case extension
                    Case ".jpg", ".jpeg"
                        worldFileName &= ".jgw"
                    Case ".png"
                        worldFileName &= ".pgw"
                    Case ".tif", ".tiff"
                        worldFileName &= ".tfw"
                    Case Else
                        ' Other extensions have no sidecar; File.Exists("") is False, so nothing
                        ' is read.
                        worldFileName = ""
                End Select

                If (IO.File.Exists(worldFileName)) Then
                    Using reader As New IO.StreamReader(worldFileName)
                        ' Six values in world-file order: x pixel size, y rotation, x rotation, y
                        ' pixel size, then the world X and Y of the top-left pixel centre.
                        Dim worldData(5) As Double

                        For i As Integer = 0 To worldData.Length - 1 Step 1
                            Dim line As String
                            ' Lines starting with # are skipped. At the end of the file ReadLine
                            ' gives Nothing, which Trim turns into "", so TryParse fails and the
                            ' method returns.
                            Do
                                line = Trim(reader.ReadLine())
                            Loop While line.StartsWith("#")
                            ' All parsing finishes before any field changes, so a bad or short
                            ' file leaves the control points untouched.
                            If (Not Double.TryParse(line, worldData(i))) Then
                                Return
                            End If
                        Next

                        ' Point 1 is the top-left pixel. Because photo Y runs upward it is photo
                        ' (0, H−1), and it maps to the file's offset.
                        _photoX1 = 0.0
                        _photoY1 = _imageHeight - 1

                        _worldX1 = worldData(4)
                        _worldY1 = worldData(5)

                        ' Point 2 is the bottom-right pixel, photo (W−1, 0). In the file's
                        ' row-down terms that is column W−1, row H−1, and _photoY1 supplies that
                        ' row count below.
                        _photoX2 = _imageWidth - 1
                        _photoY2 = 0.0

                        ' Example: A=2, B=D=0, E=−2, offset (100, 500), W=50 and H=30 give point 1
                        ' (0,29)→(100,500) and point 2 (49,0)→(198,442).
                        _worldX2 = worldData(0) * _photoX2 + worldData(2) * _photoY1 + worldData(4)
                        _worldY2 = worldData(1) * _photoX2 + worldData(3) * _photoY1 + worldData(5)
                    End Using
                End If
            End If
        End Sub

        ''' <summary>
        ''' With no file, all photo coordinates return to NaN. Otherwise only unset ones get
        ''' defaults: point 1 becomes (0, 0) and point 2 becomes (W−1, H−1), for example (639, 479)
        ''' for a 640×480 image. World coordinates are never changed here.
        ''' </summary>
        Public Sub ValidateImageCoordinates()
            If (String.IsNullOrEmpty(_fileName)) Then
                _photoX1 = Double.NaN
                _photoY1 = Double.NaN
                _photoX2 = Double.NaN
                _photoY2 = Double.NaN
            Else
                If (Double.IsNaN(_photoX1)) Then
                    _photoX1 = 0.0
                End If

                If (Double.IsNaN(_photoY1)) Then
                    _photoY1 = 0.0
                End If

                If (Double.IsNaN(_photoX2)) Then
                    _photoX2 = _imageWidth - 1
                End If

                If (Double.IsNaN(_photoY2)) Then
                    _photoY2 = _imageHeight - 1
                End If
            End If
        End Sub

        Public Overrides Sub RebuildGeometryCache()
            ' A box is built only when the pixel size is non-zero and all four corners are Valid;
            ' otherwise the cached box becomes Nothing. All corners sit at _elevation, so the box
            ' is flat.
            If (_imageWidth <> 0 AndAlso _imageHeight <> 0 AndAlso TopLeft.Valid AndAlso BottomLeft.Valid AndAlso TopRight.Valid AndAlso BottomRight.Valid) Then
                internalBoundingBox = New BoundingBox3d(New Vector3d() {
                                                        New Vector3d(BottomLeft.X, BottomLeft.Y, _elevation),
                                                        New Vector3d(BottomRight.X, BottomRight.Y, _elevation),
                                                        New Vector3d(TopLeft.X, TopLeft.Y, _elevation),
                                                        New Vector3d(TopRight.X, TopRight.Y, _elevation)})
            Else
                internalBoundingBox = Nothing
            End If

            ResizeSelectionArrays(0, 0, 0)
        End Sub

        ''' <summary>
        ''' Returns False when the file has no GeoTIFF transform, letting the caller fall back to a
        ''' .tfw file. The mapping has no rotation: as with the .tfw, the top-left pixel centre
        ''' (photo (0, H-1)) maps to the offset plus half a pixel.
        ''' </summary>
        Private Function TryLoadTransformFromGeoTiff() As Boolean
            Dim transform As ImportGeoTIFF.Transform? = ImportGeoTIFF.ReadTransformHeaders(_fileName)
            Dim unwrappedTransform As ImportGeoTIFF.Transform

            If (Not transform Is Nothing) Then
                unwrappedTransform = transform.Value
            Else
                Return False
            End If

            ' Uses the same control points as the world-file path, top-left (0, H−1) and
            ' bottom-right (W−1, 0), so ImageWidth and ImageHeight must already be set.
            _photoX1 = 0
            _photoY1 = ImageHeight - 1
            _photoX2 = ImageWidth - 1
            _photoY2 = 0

            ' Example: OffsetX 499, ScaleX 2 and width 100 give WorldX1 = 500, WorldX2 = 698.
            _worldX1 = unwrappedTransform.OffsetX + unwrappedTransform.ScaleX / 2
            _worldY1 = unwrappedTransform.OffsetY + unwrappedTransform.ScaleY / 2
            ' Point 2 lies W−1 pixel steps across from point 1, so the scale is multiplied by that
            ' count.
            _worldX2 = _worldX1 + (ImageWidth - 1) * unwrappedTransform.ScaleX
            ' Example: OffsetY 1000, ScaleY −2 and height 50 give WorldY1 = 999 and WorldY2 = 999
            ' − 98 = 901.
            _worldY2 = _worldY1 + (ImageHeight - 1) * unwrappedTransform.ScaleY

            Return True
        End Function

        ''' <summary>
        ''' Copying onto itself is skipped. The base fields are copied first, and the assignment to
        ''' source is an implicit narrowing cast, so an entity that is not a SitePhoto throws
        ''' InvalidCastException after the base copy.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            If (Not ReferenceEquals(Me, entity)) Then
                MyBase.MemberCopy(entity)

                Dim source As SitePhoto = entity

                _elevation = source._elevation
                _alpha = source._alpha
                _fileName = source._fileName
                _worldX1 = source._worldX1
                _worldY1 = source._worldY1
                _worldX2 = source._worldX2
                _worldY2 = source._worldY2
                _photoX1 = source._photoX1
                _photoY1 = source._photoY1
                _photoX2 = source._photoX2
                _photoY2 = source._photoY2
                _imageWidth = source._imageWidth
                _imageHeight = source._imageHeight
                _imageMirrorX = source._imageMirrorX
                _imageMirrorY = source._imageMirrorY
            End If
        End Sub

        ''' <summary>
        ''' Delegates to Clone. Each field this class holds is a value type or a string, so the copy
        ''' shares none of its own fields mutably with the original.
        ''' </summary>
        Public Function DeepCopy() As Object Implements SYMENIA.CalroTec.Extensions.CloneExtensions.IDeepCopy.DeepCopy
            Return Clone()
        End Function
    End Class
End Namespace
