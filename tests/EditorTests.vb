Imports System.IO

''' <summary>
''' The editing jobs that FormMain's start-up joins: typing and control codes, undo and redo,
''' selection with copy and paste, drag and drop, settings kept over a restart, printing.
''' </summary>
Public Class EditorTests

    Private Shared Function Rows(f As FormMain) As String()
        Return Ui(Function() CType(GetField(f, "row"), String()))
    End Function

    Private Shared Sub Type(f As FormMain, text As String)
        For Each c As Char In text
            CallPrivate(f, "Form1_KeyPress", f, New KeyPressEventArgs(c))
        Next
    End Sub

    Private Shared Sub Key(f As FormMain, k As Keys)
        CallPrivate(f, "Form1_KeyDown", f, New KeyEventArgs(k))
    End Sub

    <Fact>
    Public Sub StartShowsBlankPageWithOneSubpageAndStatusPanes()
        Dim f = NewEditor()
        Assert.Equal("tt-edit []", Ui(Function() f.Text))
        Assert.Equal(Space(40), Rows(f)(1))
        Assert.Equal("(1/1)", Ui(Function() f.CommandBars.StatusBar.FindPane(6).Text))
        Assert.Equal("0,1 32", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
    End Sub

    <Fact>
    Public Sub TypingWritesTextAndEscapeGivesControlCodes()
        Dim f = NewEditor()
        Type(f, "Hi")
        Key(f, Keys.Escape)
        Type(f, "A")
        Key(f, Keys.Insert)
        Key(f, Keys.Home)
        Type(f, "x")
        Assert.Equal("xHi" & Chr(1), Rows(f)(1).Substring(0, 4))
        Key(f, Keys.End)
        Key(f, Keys.Back)
        CallPrivate(f, "ProcessCmdKey", New Message(), Keys.Left)
        Assert.Equal("37,1 32", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
        Assert.Equal("Insert", Ui(Function() f.CommandBars.StatusBar.FindPane(3).Text))
        Key(f, Keys.Control Or Keys.End)
        Assert.StartsWith("39,23", Ui(Function() f.CommandBars.StatusBar.FindPane(5).Text))
    End Sub

    <Fact>
    Public Sub UndoAfterUndoAndTypingRestoresThePage()
        Dim f = NewEditor()
        Type(f, "ab")
        Exec(57643)
        Assert.Equal("a ", Rows(f)(1).Substring(0, 2))
        Exec(1032)
        Assert.Equal("ab", Rows(f)(1).Substring(0, 2))
        Exec(57643)
        Type(f, "X")
        Exec(57643)
        Assert.Equal("a  ", Rows(f)(1).Substring(0, 3))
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
        Exec(57637)
        Assert.Equal("bc", Rows(f)(20).Substring(10, 2))
        Exec(1034)
        Exec(57635)
        Assert.Equal(Space(40), Rows(f)(20))
    End Sub

    <Fact>
    Public Sub DroppedFileAndEditTfLinkAreLoaded()
        Dim f = NewEditor()
        Dim tti = Path.Combine(Path.GetTempPath(), "drop.tti")
        File.WriteAllText(tti, "PN,10000" & vbCrLf & "PS,8000" & vbCrLf & "OL,1,Dropped page" & vbCrLf)
        CallPrivate(f, "Form1_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {tti}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.StartsWith("Dropped page", Rows(f)(1))
        Assert.EndsWith("drop.tti]", Ui(Function() f.Text))

        ' an edit.tf link: 7 bits a cell, 6 bits a character; row 2 starts with "OK"
        Dim cells(999) As Integer
        cells(80) = AscW("O") : cells(81) = AscW("K")
        Dim bits = String.Concat(cells.Select(Function(c) Convert.ToString(c, 2).PadLeft(7, "0"c))).PadRight(1167 * 6, "0"c)
        Dim alphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_"
        Dim hash = String.Concat(Enumerable.Range(0, 1167).Select(Function(i) alphabet(Convert.ToInt32(bits.Substring(i * 6, 6), 2))))
        CallPrivate(f, "Form1_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.Text, "http://edit.tf/#0:" & hash), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.StartsWith("OK", Rows(f)(2))
    End Sub

    <Fact>
    Public Sub WindowPlacementAndViewTogglesAreKeptOverARestart()
        Dim f = NewEditor()
        Dim grid = CBool(GetField(f, "showGrid"))
        Exec(1050)
        Ui(Sub() f.Width = 900)
        f = NewEditor()
        Assert.Equal(Not grid, CBool(GetField(f, "showGrid")))
        Assert.Equal(900, Ui(Function() f.Width))
        Exec(1050)
    End Sub

End Class
