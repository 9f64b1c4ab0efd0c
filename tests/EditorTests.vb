' Tests that drive a FormMain mostly through its private handlers, reflection and command ids
' passed to Exec, then read its private fields, caption and status panes to check the result.
' Rows, Type and Key wrap the reflection calls the tests repeat. A dialog or message box is
' answered before the Exec or call that opens it, by registering a handler with OnDialog, OnForm
' or OnSaveDialog. Most tests start from NewEditor; some also touch the outside world through
' temporary files, the PATH variable and a PDF folder in the user's home.
Imports System.IO

''' <summary>
''' The editing jobs that FormMain's start-up joins: typing and control codes, undo and redo,
''' selection with copy and paste, drag and drop, settings kept over a restart, saving before
''' discarding, export to edit.tf, printing.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' The tests write into the returned array as well as reading it, and expect the editor's page
    ''' to change.
    ''' </summary>
    Private Shared Function Rows(f As FormMain) As String()
        Return Ui(Function() CType(GetField(f, "row"), String()))
    End Function

    ''' <summary>
    ''' Sends one KeyPress per character, in order; an empty string sends nothing.
    ''' </summary>
    Private Shared Sub Type(f As FormMain, text As String)
        For Each c As Char In text
            CallPrivate(f, "FormMain_KeyPress", f, New KeyPressEventArgs(c))
        Next
    End Sub

    ''' <summary>
    ''' Non-character keys (Escape, Insert, Home, End, Back) go to KeyDown rather than KeyPress.
    ''' </summary>
    Private Shared Sub Key(f As FormMain, k As Keys)
        CallPrivate(f, "FormMain_KeyDown", f, New KeyEventArgs(k))
    End Sub

    <Fact>
    Public Sub StartShowsBlankPageWithOneSubpageAndStatusPanes()
        Dim f = NewEditor()
        ' The brackets are empty because no file name is set yet; a changed page adds "*" before
        ' them.
        Assert.Equal("tt-edit []", Ui(Function() f.Text))
        Assert.Equal(Space(40), Rows(f)(1))
        Assert.Equal("(1/1)", Ui(Function() f.CommandBars.StatusBar.FindPane(6).Text))
        Assert.Equal("0,1 32", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
    End Sub

    <Fact>
    Public Sub TypingWritesTextAndEscapeGivesControlCodes()
        Dim f = NewEditor()
        ' Trace: "Hi" fills columns 0–1, Escape then "A" puts code 1 in column 2, Insert switches
        ' to inserting, Home returns to column 0, and "x" pushes the other three right, giving
        ' "xHi" and code 1.
        Type(f, "Hi")
        Key(f, Keys.Escape)
        Type(f, "A")
        Key(f, Keys.Insert)
        Key(f, Keys.Home)
        Type(f, "x")
        Assert.Equal("xHi" & Chr(1), Rows(f)(1).Substring(0, 4))
        Key(f, Keys.End)
        Key(f, Keys.Back)
        ' Left and Tab are handled in ProcessCmdKey, so they are sent there with an empty Message
        ' instead of through KeyDown.
        CallPrivate(f, "ProcessCmdKey", New Message(), Keys.Left)
        Assert.Equal("37,1 32", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
        Assert.Equal("Insert", Ui(Function() f.CommandBars.StatusBar.FindPane(3).Text))
        ' Tab from column 37 passes the row's end and wraps to the next row.
        CallPrivate(f, "ProcessCmdKey", New Message(), Keys.Tab)
        Assert.StartsWith("0,2 ", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
        Key(f, Keys.Control Or Keys.End)
        Assert.StartsWith("39,24", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
        ' A click on the bottom row puts the cursor there too.
        Dim bottom = 24 * CInt(GetField(f, "rowHeight")) + 2
        CallPrivate(f, "Picturebox1_MouseDown", f, New MouseEventArgs(MouseButtons.Left, 1, 2, bottom, 0))
        CallPrivate(f, "Picturebox1_MouseUp", f, New MouseEventArgs(MouseButtons.Left, 1, 2, bottom, 0))
        Assert.StartsWith("0,24", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
    End Sub

    <Fact>
    Public Sub UndoAfterUndoAndTypingRestoresThePage()
        Dim f = NewEditor()
        Type(f, "ab")
        Exec(57643)
        ' Only the last keystroke is taken back: "b" goes, "a" stays.
        Assert.Equal("a ", Rows(f)(1).Substring(0, 2))
        Exec(1032)
        Assert.Equal("ab", Rows(f)(1).Substring(0, 2))
        Exec(57643)
        ' The cursor is still at column 1 after the undo, so "X" replaces the restored space; the
        ' next undo removes "X" and does not bring "b" back.
        Type(f, "X")
        Exec(57643)
        Assert.Equal("a  ", Rows(f)(1).Substring(0, 3))
    End Sub

    <Fact>
    Public Sub UndoStopsAtThePageStartedWithOrSwitchedTo()
        Dim f = NewEditor()
        Type(f, "AB")
        Exec(57643)
        Exec(57643)
        Assert.Equal(Space(40), Rows(f)(1))
        Assert.False(CBool(GetField(f, "undoEnabled")))
        Type(f, "C")
        ' A new subpage, a copy of this one, starts the history again.
        Exec(1043)
        Exec(57643)
        ' The cursor was not moved back by the two undos, so "C" went into column 2, and it
        ' survives the undo after the new subpage.
        Assert.Equal("  C", Rows(f)(1).Substring(0, 3))
        Assert.False(CBool(GetField(f, "undoEnabled")))
    End Sub

    <Fact>
    Public Sub FastextLabelsMarkThePageAndCanBeUndone()
        Dim f = NewEditor()
        OnDialog(Of FormFastext)(Sub(d)
                                     d.TextBox1.Text = "Index"
                                     d.Button1.PerformClick()
                                 End Sub)
        Exec(1035)
        Assert.Contains("Index", Rows(f)(23))
        Assert.Equal("tt-edit*[]", Ui(Function() f.Text))
        Exec(57643)
        Assert.Equal(Space(40), Rows(f)(23))
        ' A label as long as its box leaves no room to centre it between the others; it then
        ' starts at the row's first cell.
        Dim longLabel = New String("L"c, 39)
        ' Code 2 and 19 letters make the expected 20-cell start; as every letter is L, the check
        ' holds whichever 19 of the 39 are kept.
        Dim shown = ChrW(2) & longLabel.Substring(20)
        ' The same layout is expected with the fourth box empty or filled.
        For Each boxes In {3, 4}
            OnDialog(Of FormFastext)(Sub(d)
                                         d.TextBox1.Text = "a"
                                         d.TextBox2.Text = longLabel
                                         d.TextBox3.Text = "b"
                                         If boxes = 4 Then d.TextBox4.Text = "c"
                                         d.Button1.PerformClick()
                                     End Sub)
            Exec(1035)
            Assert.StartsWith(shown, Rows(f)(23))
            Assert.Equal(40, Rows(f)(23).Length)
        Next
    End Sub

    <Fact>
    Public Sub AlignCenterFillsTheWholeSelection()
        Dim f = NewEditor()
        Ui(Sub() Rows(f)(5) = "Mixed Case Text".PadRight(40))
        Exec(1034)
        Exec(1070)
        Exec(1069)
        ' 15 characters in 40 cells leave 25 spaces: 12 go before the text and 13 after it.
        Assert.Equal(Space(12) & "Mixed Case Text" & Space(13), Rows(f)(5))
    End Sub

    <Fact>
    Public Sub SaveChangesYesAsksForANameForAnUnsavedPage()
        Dim f = NewEditor()
        Type(f, "A")
        Dim file = Path.Combine(Path.GetTempPath(), "yes-" & Guid.NewGuid().ToString("N") & ".tti")
        ' The cancelled name comes first: nothing is saved then, so the page is still unsaved and
        ' the second call asks again.
        For Each name In {Nothing, file}
            OnForm(Function(m) m.Text = "Save Changes?", Sub(m) m.DialogResult = DialogResult.Yes)
            OnSaveDialog(f, name)
            ' A cancelled name stops the caller; a given one saves there first.
            Assert.Equal(name IsNot Nothing, CBool(CallPrivate(f, "DataSafe")))
        Next
        ' Row 1 is written with all 40 of its cells, the "A" and 39 spaces.
        Assert.Contains("OL,1,A" & Space(39), IO.File.ReadAllLines(file))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SubpageStripKeepsItsSelectionWhenPagesAreInsertedOrDeleted()
        Ui(Sub()
               Dim strip As New SubPages With {.multiSelect = True}
               Dim changes As Integer = 0
               ' Counts indexChanged events so the delete below can be shown to report exactly
               ' once.
               AddHandler strip.indexChanged, Sub(indexes) changes += 1
               For i = 1 To 3
                   strip.insertPage(Nothing, i, False, -1)
               Next
               ' Three inserts leave pages 0–2; the last one gets focus before another is put in
               ' front of it.
               strip.bringFocusTo(2)
               ' A page put in before the selected one moves it down; a click on another page
               ' then leaves that page alone selected.
               strip.insertPage(Nothing, 4, False, 0)
               strip.clicked(1, False, False, False)
               Assert.Equal({1}, strip.currentSelectedItems.Cast(Of Integer)())
               ' Deleting every selected page stops at the last one, which is reported.
               strip.selectAll()
               Dim before = changes
               strip.deleteSelectedPages()
               Assert.Equal(before + 1, changes)
               strip.Dispose()
           End Sub)
    End Sub

    <Fact>
    Public Sub PreviewClosesOnEscapeAndStopsBlinking()
        NewEditor()
        Dim blink As Timers.Timer = Nothing
        OnDialog(Of FormPreview)(Sub(p)
                                     ' Taken inside the handler, while the preview is still open,
                                     ' because Escape closes it.
                                     blink = CType(GetField(p, "blinkTimer"), Timers.Timer)
                                     CallPrivate(p, "FormPreview_KeyDown", p, New KeyEventArgs(Keys.Escape))
                                 End Sub)
        Exec(1051)
        Assert.False(blink.Enabled)
    End Sub

    <Fact>
    Public Sub DragSelectCopyAndPaste()
        Dim f = NewEditor()
        Ui(Sub() Rows(f)(20) = "abcd" & Space(36))
        Dim cw = CInt(GetField(f, "columnWidth")), rh = CInt(GetField(f, "rowHeight"))
        ' drag from cell (1,20) to cell (2,20) selects "bc"; MouseMove reads the pointer itself
        Dim [to] As New Point(3 * cw - 2, 21 * rh - 2)
        CallPrivate(f, "Picturebox1_MouseDown", f, New MouseEventArgs(MouseButtons.Left, 1, cw + 2, 20 * rh + 2, 0))
        Ui(Sub() Cursor.Position = f.PictureBox1.PointToScreen([to]))
        CallPrivate(f, "Picturebox1_MouseMove", f, New MouseEventArgs(MouseButtons.Left, 0, [to].X, [to].Y, 0))
        CallPrivate(f, "Picturebox1_MouseUp", f, New MouseEventArgs(MouseButtons.Left, 1, [to].X, [to].Y, 0))
        Exec(57634)
        Ui(Sub()
               SetField(f, "cursorX", 10)
               SetField(f, "cursorY", 20)
           End Sub)
        ' The copied "bc" lands at the cursor set just before, column 10 of row 20.
        Exec(57637)
        Assert.Equal("bc", Rows(f)(20).Substring(10, 2))
        Exec(1034)
        ' After selecting everything, the cut clears row 20 as well.
        Exec(57635)
        Assert.Equal(Space(40), Rows(f)(20))
    End Sub

    <Fact>
    Public Sub DroppedFileAndEditTfLinkAreLoaded()
        Dim f = NewEditor()
        Dim tti = Path.Combine(Path.GetTempPath(), "drop.tti")
        ' A minimal page file: page number, status and one output line for row 1.
        File.WriteAllText(tti, "PN,10000" & vbCrLf & "PS,8000" & vbCrLf & "OL,1,Dropped page" & vbCrLf)
        CallPrivate(f, "FormMain_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {tti}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.StartsWith("Dropped page", Rows(f)(1))
        ' The caption ends with the dropped file's name inside the brackets.
        Assert.EndsWith("drop.tti]", Ui(Function() f.Text))

        ' an edit.tf link: 7 bits a cell, 6 bits a character; row 2 starts with "OK"
        Dim cells(999) As Integer
        ' Cells 80 and 81 are columns 0 and 1 of row 2, since each row holds 40 cells.
        cells(80) = AscW("O") : cells(81) = AscW("K")
        ' 1000 cells of 7 bits give 7000 bits, padded with zeros to 7002, which is 1167 groups of
        ' 6.
        Dim bits = String.Concat(cells.Select(Function(c) Convert.ToString(c, 2).PadLeft(7, "0"c))).PadRight(1167 * 6, "0"c)
        Dim alphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_"
        Dim hash = String.Concat(Enumerable.Range(0, 1167).Select(Function(i) alphabet(Convert.ToInt32(bits.Substring(i * 6, 6), 2))))
        CallPrivate(f, "FormMain_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.Text, "http://edit.tf/#0:" & hash), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.StartsWith("OK", Rows(f)(2))

        ' Plain words are no link: they are refused and the page stays.
        Dim caption As String = Nothing
        OnForm(Function(m) m.Text = "Error", Sub(m)
                                                 caption = m.Text
                                                 m.Close()
                                             End Sub)
        ' With the page marked unchanged, only the error box is expected to appear.
        Ui(Sub() SetField(f, "m_DataDirty", False))
        CallPrivate(f, "FormMain_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.Text, "plain words"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal("Error", caption)
        Assert.StartsWith("OK", Rows(f)(2))
    End Sub

    <Fact>
    Public Sub ExportToEditTfHandsTheLinkToXdgOpen()
        Dim f = NewEditor()
        Type(f, "Sent")
        ' An xdg-open first on PATH that writes down the link it is given.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim link = Path.Combine(dir, "link")
        Directory.CreateDirectory(dir)
        ' The link is written to a .part file and then renamed, so the polling below never reads
        ' half a link.
        File.WriteAllText(Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > """ & link & ".part"" && mv """ & link & ".part"" """ & link & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "xdg-open")).WaitForExit()
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        ' Colon-separated, so the new folder is searched before the rest of PATH.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & searchPath)
        Try
            Exec(1028)
            ' Polls for up to 100 × 100 ms, 10 seconds, because the script is started without
            ' being waited for.
            For i = 1 To 100
                If File.Exists(link) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            f = NewEditor()
            ' A fresh editor reads the link back, so the check covers the whole round trip.
            CallPrivate(f, "importEditTF", File.ReadAllText(link))
            Assert.StartsWith("Sent", Rows(f)(1))
        Finally
            ' PATH and the folder are restored even when an assertion fails.
            Environment.SetEnvironmentVariable("PATH", searchPath)
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PrintAndPrintPreviewFollowEachOther()
        Dim f = NewEditor()
        Type(f, "Printed")
        ' The stand-in printer, cups-pdf as the default queue, writes each job into ~/PDF.
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Counts the PDFs written so far; a missing folder counts as none.
        Dim printed = Function() If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf").Length, 0)
        Dim print = Sub()
                        Dim before = printed()
                        ' The print dialog is confirmed through its AcceptButton, as Enter would.
                        OnForm(Function(d) d.Text = "Print", Sub(d) CType(d.AcceptButton, Button).PerformClick())
                        Exec(57607)
                        For i = 1 To 200
                            If printed() > before Then Exit For
                            Threading.Thread.Sleep(100)
                        Next
                        ' Exactly one new file: each print command gives one job.
                        Assert.Equal(before + 1, printed())
                    End Sub
        print()
        Dim pages As Integer = -1
        OnDialog(Of PrintPreviewDialog)(Sub(d)
                                            ' Painting the preview runs the job; Mono keeps its pages in page_infos.
                                            d.PrintPreviewControl.Refresh()
                                            pages = CType(GetField(d.PrintPreviewControl, "page_infos"), Array).Length
                                            d.Close()
                                        End Sub)
        Exec(1031)
        Assert.Equal(1, pages)
        ' Printing again after the preview checks that the preview leaves printing working.
        print()
    End Sub

    <Fact>
    Public Sub WindowPlacementAndViewTogglesAreKeptOverARestart()
        Dim f = NewEditor()
        Dim grid = CBool(GetField(f, "showGrid"))
        Exec(1050)
        Ui(Sub() f.Width = 900)
        f = NewEditor()
        ' The toggled grid and the new width are read back by a new editor.
        Assert.Equal(Not grid, CBool(GetField(f, "showGrid")))
        Assert.Equal(900, Ui(Function() f.Width))
        ' Turns the grid back, so the kept setting is as it was before this test.
        Exec(1050)
    End Sub

End Class
