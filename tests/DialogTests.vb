Imports System.IO

''' <summary>
''' The drawing and subpage properties dialogs, driven through the editor's commands, and the
''' mosaic moves that work on the same pixels.
''' </summary>
Public Class DialogTests

    ''' <summary>
    ''' A blank editor whose rows 1–23 start with white graphics (code 23), so the rest of each row
    ''' is mosaic cells that drawing can set.
    ''' </summary>
    Private Function MosaicEditor() As FormMain
        Dim ed = NewEditor()
        Dim row() As String = GetField(ed, "row")
        For i = 1 To 23
            row(i) = ChrW(23) & Space(39)
        Next
        CallPrivate(ed, "drawPage")
        Return ed
    End Function

    ''' <summary>
    ''' Drags on the page between two mosaic pixels (0–79, 0–71). MouseMove reads the pointer
    ''' itself, so the pointer is moved there first.
    ''' </summary>
    Private Sub Drag(ed As FormMain, from As Point, [to] As Point)
        Dim pb = ed.PictureBox1
        Dim at = Function(p As Point) New Point(CInt((p.X + 0.5) * pb.Width / 80), CInt((p.Y + 0.5) * pb.Height / 75))
        CallPrivate(ed, "Picturebox1_MouseDown", pb, New MouseEventArgs(MouseButtons.Left, 1, at(from).X, at(from).Y, 0))
        Ui(Sub() Cursor.Position = pb.PointToScreen(at([to])))
        CallPrivate(ed, "Picturebox1_MouseMove", pb, New MouseEventArgs(MouseButtons.Left, 0, at([to]).X, at([to]).Y, 0))
        CallPrivate(ed, "Picturebox1_MouseUp", pb, New MouseEventArgs(MouseButtons.Left, 1, at([to]).X, at([to]).Y, 0))
    End Sub

    <Fact>
    Sub LineDialogDrawsThickDashedLine()
        Dim ed = MosaicEditor()
        OnDialog(Of FormLine)(Sub(f)
                                  f.NumericUpDownThickness.Value = 3
                                  f.TextBoxPattern.Text = "1100"
                                  f.ButtonOK.PerformClick()
                              End Sub)
        Exec(1116)
        ' Pixel row 31 is the middle sixel row of row 10, so a 3-pixel pen fills whole cells.
        Drag(ed, New Point(10, 31), New Point(70, 31))
        Dim line = CType(GetField(ed, "row"), String())(10).Substring(5, 31)
        Assert.Contains(CStr(ChrW(127)), line)
        Assert.Contains(" ", line.Trim())
    End Sub

    <Fact>
    Sub PatternDialogPaintsCheckeredBrush()
        Dim ed = MosaicEditor()
        OnDialog(Of FormPattern)(Sub(f)
                                     f.TextBoxPattern.Text = String.Join(vbCrLf, Enumerable.Repeat("10101010" & vbCrLf & "01010101", 4))
                                     f.NumericUpDownSize.Value = 8
                                     f.ButtonOK.PerformClick()
                                 End Sub)
        Exec(1115)
        ' The 8-pixel brush at (40, 36) covers pixels 36–43 by 32–39, which holds cells 19–20 of
        ' rows 11 and 12 whole: sixels 2, 4, 32 on odd pixel rows give "f", sixels 1, 8, 16 on even
        ' ones give "9".
        Drag(ed, New Point(30, 30), New Point(40, 36))
        Dim row() As String = GetField(ed, "row")
        Assert.Equal("ff", row(11).Substring(19, 2))
        Assert.Equal("99", row(12).Substring(19, 2))
    End Sub

    <Fact>
    Sub PixelBrushKeepsItsSizeAfterFillArea()
        Dim ed = MosaicEditor()
        OnDialog(Of FormPattern)(Sub(f)
                                     f.NumericUpDownSize.Value = 3
                                     f.ButtonOK.PerformClick()
                                 End Sub)
        Exec(1115)
        OnDialog(Of FormPattern)(Sub(f) f.ButtonCancel.PerformClick())
        Exec(1120)
        ' The pixel tool is still armed: its 3-pixel brush at (40, 36) covers pixels 39–41 by
        ' 35–37, so cell 20 of row 12 gets its top two sixel rows.
        Drag(ed, New Point(30, 30), New Point(40, 36))
        Assert.Equal("/"c, CType(GetField(ed, "row"), String())(12)(20))
        Dim size As Decimal = 0
        OnDialog(Of FormPattern)(Sub(f)
                                     If f.NumericUpDownSize.Enabled Then size = f.NumericUpDownSize.Value
                                     f.ButtonCancel.PerformClick()
                                 End Sub)
        Exec(1115)
        Assert.Equal(3D, size)
    End Sub

    <Fact>
    Sub StrokeAfterAnAnimatedLineAddsToThePage()
        Dim ed = MosaicEditor()
        Exec(1043)
        Exec(1043)
        Exec(1056)
        Exec(1056)
        Exec(1109)
        Drag(ed, New Point(10, 16), New Point(70, 16))
        OnDialog(Of FormLine)(Sub(f)
                                  f.TextBoxPattern.Text = "1100"
                                  f.CheckBoxAnimated.Checked = True
                                  f.ButtonOK.PerformClick()
                              End Sub)
        Exec(1116)
        Drag(ed, New Point(10, 31), New Point(70, 31))
        Dim before = CType(GetField(ed, "row"), String()).Clone()
        Drag(ed, New Point(10, 46), New Point(70, 46))
        Dim row() As String = GetField(ed, "row")
        ' The plain line on row 5 and the dashed one on row 10 stay as they were.
        Assert.Equal(before(5), row(5))
        Assert.Equal(before(10), row(10))
        Assert.NotEqual(before(5), ChrW(23) & Space(39))
        Assert.NotEqual(before(15), row(15))
    End Sub

    ''' <summary>
    ''' Rows 1–3 in white graphics, solid but for cells 2–5 of rows 1 and 2, which hold a
    ''' chequerboard of sixels ("f" on row 1, "9" on row 2). Each move of that selection shifts the
    ''' chequerboard one pixel, which turns it over, and clears the edge left behind; the solid
    ''' cells around it stay whole.
    ''' </summary>
    <Fact>
    Sub MosaicMovesShiftOnlyTheSelectedSixels()
        Dim ed = NewEditor()
        Dim row() As String = GetField(ed, "row")
        Drag(ed, New Point(4, 3), New Point(11, 8))
        ' command, rows 1 and 2 of cells 2–5 afterwards, and a solid cell beside the cleared edge
        For Each m In {(1071, "9991", "fff$", New Point(5, 3)), (1072, "9999", "&&&&", New Point(6, 2)),
                       (1073, "(999", "bfff", New Point(2, 3)), (1074, "8888", "ffff", New Point(6, 1))}
            Ui(Sub()
                   For i = 1 To 3
                       row(i) = ChrW(23) & StrDup(39, ChrW(127))
                   Next
                   Mid(row(1), 3, 4) = "ffff"
                   Mid(row(2), 3, 4) = "9999"
               End Sub)
            CallPrivate(ed, "drawPage")
            Exec(m.Item1)
            Assert.Equal(m.Item2, row(1).Substring(2, 4))
            Assert.Equal(m.Item3, row(2).Substring(2, 4))
            Assert.Equal(ChrW(127), row(m.Item4.Y)(m.Item4.X))
        Next
    End Sub

    <Fact>
    Sub PropertiesReachSavedFile()
        Dim ed = NewEditor()
        OnDialog(Of FormProperties)(Sub(f)
                                        f.TextBoxPN.Text = "120"
                                        f.TextBoxPS.Text = "8000"
                                        f.TextBoxDE.Text = "weather"
                                        f.ButtonOK.PerformClick()
                                    End Sub)
        Exec(1055)
        Dim file = Path.GetTempFileName()
        CallPrivate(ed, "SaveData", file)
        Dim lines = IO.File.ReadAllLines(file)
        Assert.Contains("PN,12001", lines)
        Assert.Contains("PS,8000", lines)
        Assert.Contains("DE,weather", lines)
    End Sub

    <Fact>
    Sub PageStatusSetsHeaderAndCharset()
        Dim ed = NewEditor()
        ' C204: bit 2 (value 4) hides the header and bits 9–7 = 100 choose charset 4; Cancel keeps C000.
        OnDialog(Of FormProperties)(Sub(f)
                                        f.TextBoxPS.Text = "C204"
                                        f.ButtonCancel.PerformClick()
                                    End Sub)
        Exec(1055)
        Assert.True(CBool(GetField(ed, "showHeader")))
        OnDialog(Of FormProperties)(Sub(f)
                                        f.TextBoxPS.Text = "C204"
                                        f.ButtonOK.PerformClick()
                                    End Sub)
        Exec(1055)
        Assert.False(CBool(GetField(ed, "showHeader")))
        Assert.Equal(4, CInt(GetField(ed, "charSet")))
    End Sub

End Class
