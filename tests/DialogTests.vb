Imports System.IO

''' <summary>
''' The drawing and subpage properties dialogs, driven through the editor's commands.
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
