Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' The jobs that go through the gdi32/shell32 stand-in library and the m_IFileDialog stand-in:
''' Draw > Fill and Fill…, Draw > Text… and File > Export > Animated GIF.
''' </summary>
Public Class ShellGdiTests

    ''' <summary>
    ''' Rows 1–23 in white graphics; row 2 holds an empty hole at cells 2–6 walled in by solid
    ''' blocks on rows 1–3, which a click at cell (4, 2) fills.
    ''' </summary>
    Private Shared Function FillOnWalledHole(command As Integer) As String()
        Dim ed = NewEditor()
        Dim row() As String = GetField(ed, "row")
        For i = 1 To 23
            row(i) = ChrW(23) & Space(39)
        Next
        row(1) = ChrW(23) & StrDup(39, ChrW(127))
        row(2) = ChrW(23) & ChrW(127) & Space(5) & StrDup(33, ChrW(127))
        row(3) = row(1)
        CallPrivate(ed, "drawPage")
        Exec(command)
        Click(ed, 8, 7)
        Return GetField(ed, "row")
    End Function

    ''' <summary>
    ''' Presses the left button on mosaic pixel (x, y) of the 80×72 page.
    ''' </summary>
    Private Shared Sub Click(ed As FormMain, x As Integer, y As Integer)
        Dim pb = ed.PictureBox1
        CallPrivate(ed, "Picturebox1_MouseDown", pb, New MouseEventArgs(MouseButtons.Left, 1, CInt((x + 0.5) * pb.Width / 80), CInt((y + 0.5) * pb.Height / 75), 0))
    End Sub

    <Fact>
    Sub FillFillsTheEnclosedMosaicArea()
        Dim row = FillOnWalledHole(1112)
        Assert.Equal(StrDup(39, ChrW(127)), row(2).Substring(1))
        Assert.Equal(Space(39), row(4).Substring(1))
    End Sub

    <Fact>
    Sub FillWithPatternFillsChequered()
        OnDialog(Of FormPattern)(Sub(f)
                                     f.TextBoxPattern.Text = String.Join(vbCrLf, Enumerable.Repeat("10101010" & vbCrLf & "01010101", 4))
                                     f.ButtonOK.PerformClick()
                                 End Sub)
        ' Pixel rows 6–8 take pattern rows 6, 7, 0: sixels 1, 8 and 16 of each cell, i.e. "9".
        Dim row = FillOnWalledHole(1120)
        Assert.Equal(ChrW(127) & "99999" & ChrW(127), row(2).Substring(1, 7))
    End Sub

    <Fact>
    Sub TextWritesLettersInMosaics()
        Dim ed = NewEditor()
        Dim row() As String = GetField(ed, "row")
        For i = 1 To 23
            row(i) = ChrW(23) & Space(39)
        Next
        CallPrivate(ed, "drawPage")
        OnDialog(Of FormFont)(Sub(f)
                                  f.TextBoxText.Text = "HI"
                                  f.ComboBoxFont.SelectedItem = "DejaVu Sans"
                                  f.NumericUpDownSize.Value = 30
                                  f.CheckBoxBold.Checked = True
                                  f.ButtonOK.PerformClick()
                              End Sub)
        Exec(1119)
        Click(ed, 10, 10)
        ' Read back as pixel rows, from top to bottom the letters are crossed by three strokes (the
        ' stems of H and I), then by two across the H's bar, then by three again.
        Dim runs As New List(Of Integer)
        For y = 0 To 71
            Dim line = ""
            For x = 2 To 79
                Dim c = AscW(row(y \ 3)(x \ 2))
                Dim sixels = If(c >= 96, c - 64, c - 32)
                line &= If(c >= 32 AndAlso (sixels >> ((y Mod 3) * 2 + x Mod 2) And 1) = 1, "#", " ")
            Next
            Dim strokes = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Length
            If strokes > 0 AndAlso (runs.Count = 0 OrElse runs.Last() <> strokes) Then runs.Add(strokes)
        Next
        Assert.Equal({3, 2, 3}, runs)
        ' The text is an edit of its own: the page is marked changed.
        Assert.True(CBool(GetField(ed, "m_DataDirty")))
    End Sub

    <Fact>
    Sub AnimatedGifHasOneFramePerSubpageWithTypedDelay()
        NewEditor()
        Exec(1043)
        Exec(1043)
        Dim file = Path.Combine(Path.GetTempPath(), "shellgdi-" & Guid.NewGuid().ToString("N"))
        For Each delay In {"abc", "250"}
            OnDialog(Of m_IFileDialog.FileDialogForm)(Sub(f)
                                                          f.FileNameBox.Text = file
                                                          f.Controls.Find("1304", True)(0).Text = delay
                                                          f.SaveButton.PerformClick()
                                                      End Sub)
            Exec(1135)
            ' A delay that is not a number writes nothing.
            Assert.Equal(delay = "250", IO.File.Exists(file & ".gif"))
        Next
        Using gif = Image.FromFile(file & ".gif")
            Assert.Equal(3, gif.GetFrameCount(FrameDimension.Time))
            For i = 0 To 2
                gif.SelectActiveFrame(FrameDimension.Time, i)
                Assert.Equal(25, BitConverter.ToInt32(gif.GetPropertyItem(&H5100).Value, 0))
            Next
        End Using
        IO.File.Delete(file & ".gif")
    End Sub

    <Fact>
    Sub ImageExportToGifWritesTwoBlinkFrames()
        Dim ed = NewEditor()
        Dim file = Path.Combine(Path.GetTempPath(), "shellgdi-" & Guid.NewGuid().ToString("N") & ".gif")
        OnSaveDialog(ed, file)
        Exec(1029)
        ' 999 ms and 333 ms become 100 and 33 hundredths (CUInt rounds 99.9 up).
        Using gif = Image.FromFile(file)
            Assert.Equal(2, gif.GetFrameCount(FrameDimension.Time))
            For Each i In {0, 1}
                ' libgdiplus holds the active frame's delay only, GDI+ one delay per frame.
                gif.SelectActiveFrame(FrameDimension.Time, i)
                Dim delays = gif.GetPropertyItem(&H5100).Value
                Assert.Equal({100, 33}(i), BitConverter.ToInt32(delays, If(delays.Length > 4, i * 4, 0)))
            Next
        End Using
        IO.File.Delete(file)
    End Sub

End Class
