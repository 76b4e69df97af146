' Renders a geometry node's interpolated elevation grid to a PNG and writes a text legend of its
' contour levels. Both use the node's contour color map, so legend lines match the image colors.
Imports SYMENIA.SYMENIAUtilities
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec.Extensions
Imports System.IO

Namespace CalroTec.Converters
Public Class GeomContouringRenderer

    Shared Sub RenderElevationToFile(gn As SYMENIAEntities.GeometryNode, filePath As String, Optional width As Integer = 2048, Optional height As Integer = 2048)
        Dim bb = gn.BoundingBox.ToBoundingBox2d
        ' Dividing by height - 1 makes the first row land on MinY and the last on MaxY; with 2048
        ' rows there are 2047 steps.
        Dim dy = bb.DeltaY / CDbl((height - 1))
        Dim dx = bb.DeltaX / CDbl((width - 1))

        Dim elArray(width * height - 1) As Double

        ' Each parallel iteration writes only its own row of elArray, so no locking is needed.
        Parallel.For(0, height, Sub(y)
                                    Dim yPos = bb.MinY + y * dy
                                    For x = 0 To width - 1
                                        Dim index = y * width + x
                                        Dim xPos = bb.MinX + x * dx
                                        elArray(index) = gn.GetInterpolatedElevation(xPos, yPos, False)
                                    Next
                                End Sub)
        'Create the image
        Using bitmap As Bitmap = New Bitmap(width, height, PixelFormat.Format32bppArgb)

            'Lock the bitmap for external use
            Dim data As BitmapData = bitmap.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, bitmap.PixelFormat)
            'Copy the data
            Dim bytes(width * height * 4 - 1) As Byte
            Dim cm = gn.ContourSettings.GetColorMap


            For y = 0 To height - 1
                For x = 0 To width - 1
                    Dim index = y * width + x
                    Dim color = cm.ContourColor(elArray(index))
                    ' Reversed so the three color bytes sit in the blue, green, red memory order
                    ' of Format32bppArgb.
                    Array.Reverse(color)
                    For i = 0 To 2
                        bytes(index * 4 + i) = color(i)
                    Next

                    ' NaN elevations become fully transparent pixels; all others are opaque.
                    bytes(index * 4 + 3) = If(elArray(index).IsNaN, 0, 255)
                Next
            Next
            ' One bulk copy works because a 32bpp row stride is exactly width * 4 bytes.
            Marshal.Copy(bytes, 0, data.Scan0, bytes.Length)
            bitmap.UnlockBits(data)

            ' Row 0 holds MinY but is drawn at the top, so flipping puts low Y at the bottom.
            bitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)
            'Save image before disposing
            bitmap.Save(filePath, ImageFormat.Png)
        End Using

    End Sub

    ''' <summary>
    ''' Writes one "level:c0,c1,c2" line per contour level in the settings' range.
    ''' </summary>
    Shared Sub WriteElevationLegendTextToStream(gn As SYMENIAEntities.GeometryNode, sw As StreamWriter)
        Dim cls As List(Of Double) = gn.ContourSettings.GetContourLevelsAsList(gn.ContourSettings.Range)
        Dim cm As SYMENIAColorMap = gn.ContourSettings.GetColorMap
        For Each cl In cls
            Dim color = cm.ContourColor(cl)
            sw.WriteLine($"{cl}:{color(0)},{color(1)},{color(2)}")
        Next
    End Sub
End Class

End Namespace
