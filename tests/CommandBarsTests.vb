Imports System.IO

''' <summary>
''' The command bars as a user meets them: items and shortcuts run their commands, menus show the
''' editor's states when they open, and a saved file is offered again after a restart.
''' </summary>
Public Class CommandBarsTests

    ''' <summary>
    ''' Opens the menu bar's menu with this caption, as a click on it does, and closes it again.
    ''' </summary>
    Private Sub OpenMenu(f As FormMain, caption As String)
        Ui(Sub()
               Dim menu = f.MainMenuStrip.Items.Cast(Of ToolStripMenuItem).First(Function(m) m.Text = caption)
               menu.ShowDropDown()
               menu.HideDropDown()
           End Sub)
    End Sub

    <Fact>
    Sub ViewItemRunsItsCommand()
        Dim f = NewEditor()
        Dim before As Boolean = GetField(f, "showGrid")
        Exec(1050)
        Assert.NotEqual(before, GetField(f, "showGrid"))
    End Sub

    <Fact>
    Sub MenusShowStatesWhenOpened()
        Dim f = NewEditor()
        SetField(f, "showGrid", True)
        OpenMenu(f, "&Edit")
        OpenMenu(f, "&View")
        Dim find = Function(id As Integer) f.CommandBars.DesignerControls.Find(, id)
        Assert.False(find(57643).Enabled)
        Assert.False(find(1039).Enabled)
        Assert.True(find(1050).Checked)
    End Sub

    <Fact>
    Sub ShortcutRunsOnlyAnEnabledItem()
        Dim f = NewEditor()
        CallPrivate(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.A))
        Assert.Equal(0, GetField(f, "textStartSelectionX"))
        ' Undo with no history is greyed, so Ctrl+Z leaves the page's rows alone.
        Dim rows = GetField(f, "row")
        CallPrivate(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Z))
        Assert.Same(rows, GetField(f, "row"))
    End Sub

    <Fact>
    Sub EachItemOfTheDrawAndPageMenusHasItsOwnLetter()
        Dim f = NewEditor()
        Dim letter = Function(caption As String) Char.ToUpper(caption(caption.IndexOf("&") + 1))
        Dim draw = Ui(Function() f.MainMenuStrip.Items.Cast(Of ToolStripMenuItem).First(Function(m) m.Text = "&Draw").DropDownItems.OfType(Of ToolStripMenuItem).Select(Function(i) letter(i.Text)).ToList())
        Dim page = f.CommandBars.DesignerControls.Find(, 1125).CommandBar.Controls.Cast(Of XtremeCommandBars.CommandBarControl).Select(Function(c) letter(c.Caption)).ToList()
        For Each letters In {draw, page}
            Assert.Equal(letters.Count, letters.Distinct().Count())
        Next
    End Sub

    <Fact>
    Sub SavedFileReopensFromRecentFilesAfterRestart()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "recent-" & Guid.NewGuid().ToString("N") & ".tti")
        CallPrivate(NewEditor(), "SaveData", path)
        Dim f = NewEditor()
        Assert.Null(GetField(f, "m_FileName"))
        Exec(35003)
        Assert.Equal(path, GetField(f, "m_FileName"))
        File.Delete(path)
    End Sub

End Class
