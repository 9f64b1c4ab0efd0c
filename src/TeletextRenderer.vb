''' <summary>
''' Draws a teletext page of 25 rows by 40 cells into a bitmap following the level-1 spacing
''' attributes, and hands back what each cell shows in the bitmap's Tag. Text is drawn with the
''' system's monospaced font, mosaics as filled blocks.
''' </summary>
Public Class TeletextRenderer

    ''' <summary>
    ''' Cell sizes in pixels in ascending order: index i is i + 2 wide and five quarters of that high,
    ''' so index 3 (5×6) is the largest whose page fits a 200×168 thumbnail, index 16 is 18×22 and
    ''' index 33 (35×43) fills a 1920×1080 screen.
    ''' </summary>
    Public fontSizes() As Size

    ''' <summary>
    ''' The eight teletext colours: 0 black, 1 red, 2 green, 3 yellow, 4 blue, 5 magenta, 6 cyan,
    ''' 7 white.
    ''' </summary>
    Public teletextColor() As Color = {Color.FromArgb(0, 0, 0), Color.FromArgb(255, 0, 0), Color.FromArgb(0, 255, 0), Color.FromArgb(255, 255, 0),
                                        Color.FromArgb(0, 0, 255), Color.FromArgb(255, 0, 255), Color.FromArgb(0, 255, 255), Color.FromArgb(255, 255, 255)}

    ''' <summary>
    ''' What one cell shows after the attributes before it in its row have been applied.
    ''' </summary>
    Public Structure characterProperties
        ''' <summary>The code 0–127 in the cell (after placeholder substitution).</summary>
        Public teletextCode As Integer
        ''' <summary>The foreground colour in force for the cell.</summary>
        Public foregroundColor As Color
        ''' <summary>True when the cell is in mosaic mode.</summary>
        Public isGraphics As Boolean
        ''' <summary>
        ''' The six-bit sixel pattern of the mosaic character in the cell, bit n being sixel n counted
        ''' left to right, top to bottom; -1 for text, control codes and capitals that blast through.
        ''' </summary>
        Public mosaic As Integer
    End Structure

    ''' <summary>
    ''' The 13 national positions of the G0 Latin set and, per charSet 0–7, the characters that
    ''' replace them: English, German, Swedish/Finnish, Italian, French, Portuguese/Spanish,
    ''' Czech/Slovak; 7 has no subset of its own and shows English.
    ''' </summary>
    Private Const nationalPositions As String = "#$@[\]^_`{|}~"
    Private ReadOnly nationalChars() As String = {"£$@←½→↑#―¼‖¾÷", "#$§ÄÖÜ^_°äöüß", "#¤ÉÄÖÅÜ_éäöåü", "£$é°ç→↑#ùàòèì",
                                                  "éïàëêùî#èâôûç", "ç$¡áéíóú¿üñèà", "#ůčťžýířéáěúš", "£$@←½→↑#―¼‖¾÷"}

    ''' <summary>
    ''' One brush per teletext colour.
    ''' </summary>
    Private brushes(7) As SolidBrush
    ''' <summary>
    ''' One font per cell size, made when that size is first drawn.
    ''' </summary>
    Private fonts() As Font
    Private cellFormat As New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip) With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

    Public Sub New()
        ReDim fontSizes(60)
        For i As Integer = 0 To 60
            fontSizes(i) = New Size(i + 2, (i + 2) * 5 \ 4)
        Next
        ReDim fonts(60)
        For i As Integer = 0 To 7
            brushes(i) = New SolidBrush(teletextColor(i))
        Next
    End Sub

    ''' <summary>
    ''' Renders rows 0–24 (the first 40 characters of each) at cell size fontSizes(fontSize) and
    ''' returns the bitmap with a characterProperties(40, 24) array, indexed (column, row), as its
    ''' Tag. blinkPhase True hides flashing cells, showHidden reveals concealed ones, showBox shows
    ''' only boxed cells, showControlCodes marks control code cells with a frame, allowBlack lets codes
    ''' 0 and 16 select black, and with interpretCodes each key of interpretDictionary found in a row
    ''' is replaced by its value first.
    ''' </summary>
    Public Function generateBitmap(rows() As String, fontSize As Integer, charSet As Integer, showBox As Boolean, blinkPhase As Boolean, showHidden As Boolean, showControlCodes As Boolean, allowBlack As Boolean, interpretCodes As Boolean, interpretDictionary As Dictionary(Of String, String)) As Bitmap

        Dim w As Integer = fontSizes(fontSize).Width
        Dim h As Integer = fontSizes(fontSize).Height
        If fonts(fontSize) Is Nothing Then fonts(fontSize) = New Font(FontFamily.GenericMonospace, h, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim national As String = nationalChars(charSet)

        Dim bmp As New Bitmap(40 * w, 25 * h)
        Dim props(40, 24) As characterProperties
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(teletextColor(0))

        ' True for the row below a double-height row: its cells get properties but are not drawn.
        Dim skipRow As Boolean = False

        For y As Integer = 0 To 24

            Dim text As String = rows(y)
            If interpretCodes AndAlso interpretDictionary IsNot Nothing Then
                For Each kv In interpretDictionary
                    text = text.Replace(kv.Key, kv.Value)
                Next
            End If
            ' A substituted value may be shorter than its key.
            text = text.PadRight(40)

            Dim codes(39) As Integer
            For x As Integer = 0 To 39
                codes(x) = AscW(text(x)) And 127
            Next
            ' Every cell of a row holding a double height code has its background drawn two rows high.
            Dim doubleRow As Boolean = Array.IndexOf(codes, 13) >= 0
            Dim rowH As Integer = If(doubleRow, 2 * h, h)

            ' Attributes at the start of a row.
            Dim fg As Integer = 7, bg As Integer = 0
            Dim mosaicMode As Boolean = False, separated As Boolean = False, flash As Boolean = False
            Dim conceal As Boolean = False, boxed As Boolean = False, doubleHeight As Boolean = False
            Dim hold As Boolean = False, held As Integer = 0, heldSeparated As Boolean = False

            For x As Integer = 0 To 39
                Dim c As Integer = codes(x)

                ' Set-at attributes apply to the code's own cell.
                Select Case c
                    Case 9 : flash = False
                    Case 12
                        If doubleHeight Then held = 0
                        doubleHeight = False
                    Case 24 : conceal = True
                    Case 25 : separated = False
                    Case 26 : separated = True
                    Case 28 : bg = 0
                    Case 29 : bg = fg
                    Case 30 : hold = True
                End Select

                ' Mosaic characters are 32–63 and 96–127 in mosaic mode; 64–95 blast through as text.
                Dim sixels As Integer = -1
                If mosaicMode AndAlso (c And 32) <> 0 Then
                    sixels = (c And 31) Or ((c And 64) >> 1)
                    held = sixels
                    heldSeparated = separated
                End If
                props(x, y) = New characterProperties With {.teletextCode = c, .foregroundColor = teletextColor(fg), .isGraphics = mosaicMode, .mosaic = sixels}

                If Not skipRow AndAlso (boxed OrElse Not showBox) Then
                    Dim left As Integer = x * w, top As Integer = y * h
                    Dim glyphH As Integer = If(doubleHeight, 2 * h, h)
                    If bg <> 0 Then g.FillRectangle(brushes(bg), left, top, w, rowH)
                    If Not (flash And blinkPhase) AndAlso Not (conceal And Not showHidden) Then
                        If sixels >= 0 Then
                            drawMosaic(g, brushes(fg), left, top, w, glyphH, sixels, separated)
                        ElseIf c < 32 AndAlso hold AndAlso mosaicMode AndAlso Not showControlCodes Then
                            drawMosaic(g, brushes(fg), left, top, w, glyphH, held, heldSeparated)
                        ElseIf c = 127 Then
                            drawMosaic(g, brushes(fg), left, top, w, glyphH, 63, False)
                        ElseIf c > 32 Then
                            Dim ch As Char = ChrW(c)
                            Dim p As Integer = nationalPositions.IndexOf(ch)
                            If p >= 0 Then ch = national(p)
                            g.TranslateTransform(left, top)
                            If doubleHeight Then g.ScaleTransform(1, 2)
                            g.DrawString(ch, fonts(fontSize), brushes(fg), New RectangleF(0, 0, w, h), cellFormat)
                            g.ResetTransform()
                        End If
                    End If
                    If c < 32 AndAlso showControlCodes Then g.DrawRectangle(Pens.Gray, left, top, w - 1, h - 1)
                End If

                ' Set-after attributes apply from the next cell on.
                Select Case c
                    Case 0 To 7, 16 To 23
                        If (c And 7) <> 0 OrElse allowBlack Then fg = c And 7
                        If mosaicMode <> (c >= 16) Then held = 0
                        mosaicMode = (c >= 16)
                        conceal = False
                    Case 8 : flash = True
                    Case 10 : boxed = False
                    Case 11 : boxed = True
                    Case 13
                        If Not doubleHeight Then held = 0
                        doubleHeight = True
                    Case 31 : hold = False
                End Select
            Next

            skipRow = doubleRow AndAlso Not skipRow
        Next

        g.Dispose()
        bmp.Tag = props
        Return bmp

    End Function

    ''' <summary>
    ''' Fills the set sixels of a w × h cell at (left, top): two columns, three rows. Separated
    ''' sixels leave a gap of a sixth of the cell width on their left and bottom.
    ''' </summary>
    Private Sub drawMosaic(g As Graphics, b As Brush, left As Integer, top As Integer, w As Integer, h As Integer, sixels As Integer, separated As Boolean)
        Dim gap As Integer = If(separated, Math.Max(1, w \ 6), 0)
        For n As Integer = 0 To 5
            If (sixels And (1 << n)) <> 0 Then
                Dim x0 As Integer = (n Mod 2) * w \ 2, x1 As Integer = (n Mod 2 + 1) * w \ 2
                Dim y0 As Integer = (n \ 2) * h \ 3, y1 As Integer = (n \ 2 + 1) * h \ 3
                g.FillRectangle(b, left + x0 + gap, top + y0, x1 - x0 - gap, y1 - y0 - gap)
            End If
        Next
    End Sub

End Class
