''' <summary>
''' The level-1 rules of TeletextRenderer, checked through generateBitmap at size index 16 (18×22
''' cells): the properties in the Tag and the colour at the centre of drawn cells.
''' </summary>
Public Class RendererTests

    Private ReadOnly r As New TeletextRenderer

    ''' <summary>
    ''' A page whose rows 1, 2, … are the given strings, padded to 40; the rest are spaces.
    ''' </summary>
    Private Function Page(ParamArray lines() As String) As String()
        Dim rows(24) As String
        For i As Integer = 0 To 24
            rows(i) = If(i >= 1 AndAlso i <= lines.Length, lines(i - 1), "").PadRight(40)
        Next
        Return rows
    End Function

    Private Function Render(rows() As String, Optional charSet As Integer = 0, Optional showBox As Boolean = False, Optional blinkPhase As Boolean = False,
                            Optional showHidden As Boolean = False, Optional allowBlack As Boolean = False, Optional dict As Dictionary(Of String, String) = Nothing) As Bitmap
        Return r.generateBitmap(rows, 16, charSet, showBox, blinkPhase, showHidden, False, allowBlack, dict IsNot Nothing, dict)
    End Function

    ''' <summary>The colour index at the centre of cell (x, y), -1 for a colour not in the palette.</summary>
    Private Function CellColour(bmp As Bitmap, x As Integer, y As Integer) As Integer
        Dim c As Color = bmp.GetPixel(x * 18 + 9, y * 22 + 11)
        Return Array.FindIndex(r.teletextColor, Function(t) t.ToArgb() = c.ToArgb())
    End Function

    Private Function Props(bmp As Bitmap) As TeletextRenderer.characterProperties(,)
        Return CType(bmp.Tag, TeletextRenderer.characterProperties(,))
    End Function

    <Fact>
    Public Sub ColoursAndMosaicsSetTheCellProperties()
        ' red text, green mosaics: a full block, "#" (sixels 0 and 1), then "A" blasting through.
        Dim bmp = Render(Page(Chr(1) & "A" & Chr(18) & Chr(127) & "#A" & Chr(26) & Chr(127) & Chr(0) & Chr(16) & Chr(127)))
        Dim p = Props(bmp)
        Assert.Equal(New Size(720, 550), bmp.Size)
        Assert.Equal(r.teletextColor(7), p(0, 1).foregroundColor)   ' set-after: the code's own cell is still white
        Assert.Equal(r.teletextColor(1), p(1, 1).foregroundColor)
        Assert.Equal(65, p(1, 1).teletextCode)
        Assert.False(p(1, 1).isGraphics)
        Assert.Equal(-1, p(2, 1).mosaic)
        Assert.Equal({63, 3, -1}, {p(3, 1).mosaic, p(4, 1).mosaic, p(5, 1).mosaic})
        Assert.True(p(5, 1).isGraphics)
        Assert.Equal(2, CellColour(bmp, 3, 1))
        ' Separated: the left edge of a full block is a gap.
        Assert.Equal(0, bmp.GetPixel(7 * 18, 1 * 22 + 5).ToArgb() And &HFFFFFF)
        ' Without allowBlack, 0 and 16 keep green and only switch the mode.
        Assert.False(p(9, 1).isGraphics)
        Assert.Equal(r.teletextColor(2), p(10, 1).foregroundColor)
        Assert.Equal(r.teletextColor(0), Props(Render(Page(Chr(0) & "A"), allowBlack:=True))(1, 1).foregroundColor)
    End Sub

    <Fact>
    Public Sub HoldShowsTheLastMosaicInControlCells()
        ' Held from the hold code on, in the colour before each set-after code, until the release.
        Dim held = Render(Page(Chr(17) & Chr(127) & Chr(30) & Chr(19) & Chr(31) & Chr(20)))
        Assert.Equal({1, 1, 3, 0}, {CellColour(held, 2, 1), CellColour(held, 3, 1), CellColour(held, 4, 1), CellColour(held, 5, 1)})
        Assert.Equal(-1, Props(held)(2, 1).mosaic)
        Dim released = Render(Page(Chr(17) & Chr(127) & Chr(3)))
        Assert.Equal(0, CellColour(released, 2, 1))
    End Sub

    <Fact>
    Public Sub DoubleHeightCoversTheRowBelow()
        Dim bmp = Render(Page(Chr(13) & Chr(17) & Chr(127) & Chr(29), Chr(20) & Chr(127) & Chr(127), Chr(20) & Chr(127)))
        Assert.Equal(1, CellColour(bmp, 2, 2))      ' the red block reaches into row 2
        Assert.Equal(1, CellColour(bmp, 5, 2))      ' and so does the new background
        Assert.Equal(0, CellColour(bmp, 1, 2))      ' row 2's own blue blocks are not drawn
        Assert.Equal(127, Props(bmp)(1, 2).teletextCode)
        Assert.Equal(4, CellColour(bmp, 1, 3))      ' row 3 is drawn again
        Assert.Equal(0, CellColour(Render(Page(Chr(17) & Chr(127))), 1, 2))
    End Sub

    <Fact>
    Public Sub FlashConcealAndBoxHideCells()
        Dim rows = Page(Chr(8) & Chr(127) & Chr(9) & Chr(127), Chr(24) & Chr(127) & Chr(2) & Chr(127), Chr(11) & Chr(127) & Chr(10) & Chr(127))
        Dim steady = Render(rows)
        Assert.Equal({7, 7, 0, 2, 7, 7}, {CellColour(steady, 1, 1), CellColour(steady, 3, 1), CellColour(steady, 1, 2), CellColour(steady, 3, 2), CellColour(steady, 1, 3), CellColour(steady, 3, 3)})
        Dim flashOff = Render(rows, blinkPhase:=True)
        Assert.Equal({0, 7}, {CellColour(flashOff, 1, 1), CellColour(flashOff, 3, 1)})
        Assert.Equal(7, CellColour(Render(rows, showHidden:=True), 1, 2))
        Dim boxed = Render(rows, showBox:=True)
        Assert.Equal({7, 0, 0}, {CellColour(boxed, 1, 3), CellColour(boxed, 3, 3), CellColour(boxed, 3, 2)})
    End Sub

    <Fact>
    Public Sub CharSetPicksTheNationalSubset()
        Dim rows = Page("[A")
        Dim Cell = Function(b As Bitmap, x As Integer) String.Join(",", Enumerable.Range(0, 18 * 22).Select(Function(i) b.GetPixel(x * 18 + i Mod 18, 22 + i \ 18).ToArgb()))
        Dim english = Render(rows, 0), german = Render(rows, 1), swedish = Render(rows, 2)
        Assert.NotEqual(Cell(english, 0), Cell(german, 0))      ' ← against Ä
        Assert.Equal(Cell(german, 0), Cell(swedish, 0))         ' both Ä
        Assert.Equal(Cell(english, 1), Cell(german, 1))         ' A is not a national position
    End Sub

    <Fact>
    Public Sub PlaceholdersAreReplacedOnlyWhenInterpreted()
        Dim dict As New Dictionary(Of String, String) From {{"%t:tt:.tt", " 9:05:07"}, {"%tt:tt", " 12:34"}}
        Dim rows = Page("%tt:tt|%t:tt:.tt|")
        Dim p = Props(Render(rows, dict:=dict))
        Dim shown = New String(Enumerable.Range(0, 17).Select(Function(x) ChrW(p(x, 1).teletextCode)).ToArray())
        Assert.Equal(" 12:34| 9:05:07| ", shown)
        Assert.Equal(AscW("%"), Props(Render(rows))(0, 1).teletextCode)
    End Sub

End Class
