' Scales an image to a given pixel size using high-quality bicubic drawing. The aspect overload
' stretches one side by a factor and then calls the pixel-size overload.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace CalroTec.Utilities
	Public Class ResizeImage
		Public Shared Function Resize(ByVal img As Image, ByVal width As Integer, ByVal height As Integer) As Image
			Dim destRect = New Rectangle(0, 0, width, height)
			Dim destImage = New Bitmap(width, height)

			' Copies the source DPI so the result keeps the same resolution.
			destImage.SetResolution(img.HorizontalResolution, img.VerticalResolution)

			Using gfx = Graphics.FromImage(destImage)
				gfx.CompositingMode = CompositingMode.SourceCopy
				gfx.CompositingQuality = CompositingQuality.HighQuality
				gfx.InterpolationMode = InterpolationMode.HighQualityBicubic
				gfx.SmoothingMode = SmoothingMode.HighQuality
				gfx.PixelOffsetMode = PixelOffsetMode.HighQuality

				Using attributes = New ImageAttributes()
					' Mirroring edge pixels keeps interpolation from blending in a faint border.
					attributes.SetWrapMode(WrapMode.TileFlipXY)
					gfx.DrawImage(img, destRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attributes)
				End Using
			End Using

			Return destImage
		End Function

		Public Shared Function Resize(ByVal img As Image, ByVal aspectRatio As Double) As Image
			Dim width = img.Width
			Dim height = img.Height

			' For a 100x50 image, ratio 2 gives 200x50 and ratio 0.5 gives 100x100. Ratio 1 leaves
			' the size unchanged.
			If (aspectRatio > 1) Then

				width = aspectRatio * width
			Else
				height = height / aspectRatio
			End If

			Return Resize(img, width, height)
		End Function
	End Class
End Namespace
