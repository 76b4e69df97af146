' Turns a string into a bitmap with GDI+ and keeps the result as a flat R,G,B,A byte array,
' alongside an ART_TEXT record holding the text, size, font, colours and border flag. All the work
' happens in Initialize during construction. It measures the text on a 1x1 scratch bitmap, sizes
' the real bitmap (swapping width and height for vertical text), then draws the optional border
' and the text and copies the pixels out. Horizontal text is stored bottom row first, and vertical
' text with each row mirrored left to right.
Namespace SYMENIAArtWork
    <Serializable()> Public Class CADTextImage
        Private iw, ih As Integer
        Private pixels() As Byte
        Private epsText As New CADArtDEF.ART_TEXT

        Public ReadOnly Property PixelsInfo As Byte()
            Get
                Return pixels
            End Get
        End Property

        Public ReadOnly Property ImageWidth As Integer
            Get
                Return iw
            End Get
        End Property

        Public ReadOnly Property ImageHeight As Integer
            Get
                ' Reports one less than the bitmap height held in ih; the ART_TEXT record's height
                ' takes this reduced value.
                Return ih - 1
            End Get
        End Property
        <Serializable()> Public Enum DRAW_OPTION
            BOTH
            SCREEN_ONLY
            EPS_ONLY
        End Enum
        Public Sub New(ByVal theText As String, ByVal template As View.FontViewTemplate, Optional ByVal blnVertical As Boolean = False)
            Initialize(theText, template.Font, template.FontColor, template.BackColor, template.Border, blnVertical)
        End Sub

        Public Sub New(ByVal theText As String, ByVal theFont As Font, ByVal fColor As Color, ByVal bColor As Color, ByVal blnShowBorder As Boolean, ByVal blnVertical As Boolean)
            Initialize(theText, theFont, fColor, bColor, blnShowBorder, blnVertical)
        End Sub
        Private Sub Initialize(ByVal theText As String, ByVal theFont As Font, ByVal fColor As Color, ByVal bColor As Color, ByVal blnShowBorder As Boolean, ByVal blnVertical As Boolean)
            Dim bm As New Bitmap(1, 1)
            Dim g As Graphics = Graphics.FromImage(bm)
            Dim pen As New Pen(fColor)
            Dim sf As New StringFormat
            Dim brush As New SolidBrush(fColor)
            If theText IsNot Nothing Then


                ' Tabs are removed before measuring so that the measured size and the drawn text
                ' match.
                theText = theText.Replace(vbTab, "")
            End If
            ' Each size is the measured float rounded by CInt plus one pixel; a measured width of
            ' 57.4 gives 58.
            iw = CInt(g.MeasureString(theText, theFont).Width) + 1
            ih = CInt(g.MeasureString(theText, theFont).Height) + 1

            ' Vertical text runs top to bottom, so the bitmap swaps width and height to fit it.
            If blnVertical Then
                Dim t As Integer = iw
                iw = ih
                ih = t

            End If

            ' The 1x1 bitmap served only for measuring; it is replaced by one of the final size
            ' before anything is drawn.
            g.Dispose() : bm.Dispose() : bm = New Bitmap(iw, ih) : g = Graphics.FromImage(bm)
            g.Clear(bColor)
            If blnVertical Then
                If blnShowBorder Then g.DrawRectangle(pen, 0, 0, iw - 1, ih - 2)

            Else
                If blnShowBorder Then g.DrawRectangle(pen, 0, 1, iw - 1, ih - 2)

            End If
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            Dim i As Integer
            If blnVertical Then
                sf.FormatFlags = StringFormatFlags.DirectionVertical
                g.DrawString(theText, theFont, brush, 0, 0, sf)
                g.Flush()
                ' Four bytes per pixel in R, G, B, A order; the loop's pixel (x, y) starts at
                ' index (y * iw + x) * 4.
                ReDim pixels(iw * ih * 4)
                i = 0
                For y As Integer = 0 To ih - 1
                    For x As Integer = 0 To iw - 1
                        ' Reading column iw - 1 - x mirrors each row, so the first four bytes of a
                        ' row come from the bitmap's rightmost pixel.
                        Dim c As Color = bm.GetPixel(iw - 1 - x, y)
                        pixels(i + 0) = c.R : pixels(i + 1) = c.G : pixels(i + 2) = c.B : pixels(i + 3) = c.A
                        i += 4

                    Next x
                Next y
            Else
                g.DrawString(theText, theFont, brush, 0, 1)
                g.Flush()
                ReDim pixels(iw * ih * 4)
                i = 0
                For y As Integer = 0 To ih - 1
                    For x As Integer = 0 To iw - 1
                        ' Reading row ih - 1 - y stores the bottom bitmap row first; with ih = 20,
                        ' the first stored row is bitmap row 19.
                        Dim c As Color = bm.GetPixel(x, ih - 1 - y)
                        pixels(i + 0) = c.R : pixels(i + 1) = c.G : pixels(i + 2) = c.B : pixels(i + 3) = c.A
                        i += 4

                    Next
                Next
            End If
            bm.Dispose() : g.Dispose()
            pen.Dispose() : sf.Dispose() : brush.Dispose()
            epsText.strText = theText
            epsText.width = ImageWidth
            epsText.height = ImageHeight
            epsText.theFont = theFont
            epsText.fontColor = fColor
            ' The background counts as transparent only when its alpha is exactly 0; any partial
            ' alpha is treated as opaque.
            epsText.isBackColorTransparent = bColor.A = 0
            epsText.backColor = bColor
            epsText.border = blnShowBorder
        End Sub

    End Class

End Namespace
