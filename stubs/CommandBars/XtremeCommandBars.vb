' Stands in for the XtremeCommandBars type library of the Codejock CommandBars ActiveX control:
' the bars, their controls, the recent file list and the status bar, built on Windows Forms tool
' strips. Only the members the editor calls are here.

Namespace XtremeCommandBars

    ''' <summary>
    ''' Where a bar created by AxCommandBars.Add goes; the editor only creates popup bars.
    ''' </summary>
    Public Enum XTPBarPosition
        xtpBarPopup = 5
    End Enum

    ''' <summary>
    ''' A list of controls. Enumerating it gives the controls in the order they sit on their bar.
    ''' </summary>
    Public Class CommandBarControls
        Implements IEnumerable

        Friend ReadOnly List As New List(Of CommandBarControl)

        ''' <summary>
        ''' The first control with this id, searching each control before the controls of its popup;
        ''' Nothing when there is none. type is not looked at: controls here are buttons or popups.
        ''' </summary>
        Public Function Find(Optional type As Integer = 0, Optional id As Integer = 0) As CommandBarControl
            For Each c In List
                If c.Id = id Then Return c
                If c.CommandBar IsNot Nothing Then
                    Dim found = c.CommandBar.Controls.Find(type, id)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' A bar: the menu bar, a toolbar, a popup's drop-down or a context menu, shown by its tool strip.
    ''' A drop-down raises the owner's UpdateEvent for each of its controls just before it opens.
    ''' </summary>
    Public Class CommandBar

        Friend ReadOnly Owner As AxXtremeCommandBars.AxCommandBars
        Friend ReadOnly Strip As ToolStrip

        ''' <summary>
        ''' The controls on this bar, in order.
        ''' </summary>
        Public ReadOnly Property Controls As New CommandBarControls

        Friend Sub New(owner As AxXtremeCommandBars.AxCommandBars, strip As ToolStrip)
            Me.Owner = owner
            Me.Strip = strip
            If TypeOf strip Is ToolStripDropDown Then
                AddHandler DirectCast(strip, ToolStripDropDown).Opening, Sub() owner.UpdateControls(Controls.List)
            End If
        End Sub

        ''' <summary>
        ''' Adds a button, or a popup with a bar of its own, at the end of the controls; its item goes
        ''' to the strip at stripIndex (-1: at the end), after a separator when beginGroup is set.
        ''' </summary>
        Friend Function Add(id As Integer, caption As String, popup As Boolean, beginGroup As Boolean, Optional stripIndex As Integer = -1) As CommandBarControl
            Dim c As New CommandBarControl(Me, id, caption, popup, beginGroup)
            If stripIndex < 0 Then stripIndex = Strip.Items.Count
            If beginGroup AndAlso stripIndex > 0 Then
                Strip.Items.Insert(stripIndex, New ToolStripSeparator)
                stripIndex += 1
            End If
            Strip.Items.Insert(stripIndex, c.Item)
            Controls.List.Add(c)
            Return c
        End Function

        ''' <summary>
        ''' Takes a control and its item off this bar.
        ''' </summary>
        Friend Sub Remove(c As CommandBarControl)
            Controls.List.Remove(c)
            Strip.Items.Remove(c.Item)
        End Sub

        ''' <summary>
        ''' Shows a popup bar (one made by AxCommandBars.Add) as a context menu at the mouse pointer.
        ''' </summary>
        Public Sub ShowPopup()
            DirectCast(Strip, ContextMenuStrip).Show(Cursor.Position)
        End Sub

    End Class

    ''' <summary>
    ''' A command on a bar: a menu item or toolbar button whose click raises the owner's Execute event,
    ''' or a popup whose CommandBar holds the controls of its drop-down.
    ''' </summary>
    Public Class CommandBarControl

        Friend ReadOnly Item As ToolStripItem
        Friend ReadOnly Parent As CommandBar
        Friend ReadOnly BeginGroup As Boolean

        ''' <summary>
        ''' The command id that Execute and UpdateEvent handlers dispatch on.
        ''' </summary>
        Public ReadOnly Property Id As Integer

        ''' <summary>
        ''' The popup's own bar; Nothing for a button.
        ''' </summary>
        Public ReadOnly Property CommandBar As CommandBar

        ''' <summary>
        ''' Free text carried to the Execute handler; a recent file entry holds its path here.
        ''' </summary>
        Public Property Parameter As String

        Friend Sub New(parent As CommandBar, id As Integer, caption As String, popup As Boolean, beginGroup As Boolean)
            Me.Parent = parent
            Me.Id = id
            Me.BeginGroup = beginGroup
            If TypeOf parent.Strip Is MenuStrip OrElse TypeOf parent.Strip Is ToolStripDropDown Then
                Dim menuItem As New ToolStripMenuItem(caption)
                If popup Then CommandBar = New CommandBar(parent.Owner, menuItem.DropDown)
                Item = menuItem
            Else
                Item = New ToolStripButton(caption)
            End If
            If CommandBar Is Nothing Then AddHandler Item.Click, Sub() Execute()
        End Sub

        Public Property Caption As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Greys the item out when False. Only a change touches the item, so the idle updates of the
        ''' toolbar do not repaint it again and again.
        ''' </summary>
        Public Property Enabled As Boolean
            Get
                Return Item.Enabled
            End Get
            Set(value As Boolean)
                If Item.Enabled <> value Then Item.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Shows a tick on a menu item, or a pressed toolbar button.
        ''' </summary>
        Public Property Checked As Boolean
            Get
                If TypeOf Item Is ToolStripButton Then Return DirectCast(Item, ToolStripButton).Checked
                Return DirectCast(Item, ToolStripMenuItem).Checked
            End Get
            Set(value As Boolean)
                If Checked = value Then Exit Property
                If TypeOf Item Is ToolStripButton Then
                    DirectCast(Item, ToolStripButton).Checked = value
                Else
                    DirectCast(Item, ToolStripMenuItem).Checked = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Adds a copy of this control, with the controls of its popup, to the end of bar.
        ''' </summary>
        Public Function Copy(bar As CommandBar) As CommandBarControl
            Dim c = bar.Add(Id, Caption, CommandBar IsNot Nothing, BeginGroup)
            c.Parameter = Parameter
            If CommandBar IsNot Nothing Then
                For Each child In CommandBar.Controls.List
                    child.Copy(c.CommandBar)
                Next
            End If
            Return c
        End Function

        ''' <summary>
        ''' Runs the command: raises the owner's Execute event with this control, as a click does.
        ''' </summary>
        Public Sub Execute()
            Parent.Owner.RaiseExecute(Me)
        End Sub

    End Class

    ''' <summary>
    ''' The most recently opened or saved files, newest first, shown as entries (id 35003, Parameter
    ''' the path) at the recentfiles place of the File menu.
    ''' </summary>
    Public Class RecentFileList

        ''' <summary>
        ''' How many files the menu shows.
        ''' </summary>
        Private Const MaxFiles As Integer = 4

        Friend ReadOnly Files As New List(Of String)
        Private ReadOnly entries As New List(Of CommandBarControl)
        Private bar As CommandBar
        Private anchor As ToolStripSeparator

        ''' <summary>
        ''' Puts path at the top of the list, dropping an older entry for it and the oldest beyond
        ''' the maximum.
        ''' </summary>
        Public Sub Add(path As String)
            Files.Remove(path)
            Files.Insert(0, path)
            If Files.Count > MaxFiles Then Files.RemoveAt(MaxFiles)
            ShowEntries()
        End Sub

        ''' <summary>
        ''' Sets where the entries go: after a separator put at the end of bar now.
        ''' </summary>
        Friend Sub Place(bar As CommandBar)
            Me.bar = bar
            anchor = New ToolStripSeparator
            bar.Strip.Items.Add(anchor)
            ShowEntries()
        End Sub

        Private Sub ShowEntries()
            If bar Is Nothing Then Exit Sub
            For Each c In entries
                bar.Remove(c)
            Next
            entries.Clear()
            Dim index = bar.Strip.Items.IndexOf(anchor) + 1
            For i = 0 To Files.Count - 1
                Dim c = bar.Add(35003, "&" & (i + 1) & " " & Files(i), False, False, index + i)
                c.Parameter = Files(i)
                entries.Add(c)
            Next
            anchor.Visible = Files.Count > 0
        End Sub

    End Class

    ''' <summary>
    ''' The status bar at the bottom of the form: panes in the order added, and a mouse-down event
    ''' with the VB6 button and shift codes.
    ''' </summary>
    Public Class StatusBar

        Friend ReadOnly Strip As New StatusStrip
        Private ReadOnly panes As New List(Of StatusBarPane)
        Private shown As Boolean = True

        ''' <summary>
        ''' Raised on a mouse press on the bar. Button is 1 left, 2 right, 4 middle; Shift adds 1
        ''' Shift, 2 Ctrl, 4 Alt; x and y are in the bar's coordinates, as HitTest takes them.
        ''' </summary>
        Public Event MouseDownEvent(Button As Short, Shift As Short, x As Integer, y As Integer)

        Friend Sub New()
            AddHandler Strip.MouseDown,
                Sub(sender As Object, e As MouseEventArgs)
                    RaiseEvent MouseDownEvent(CShort(CInt(e.Button) >> 20), CShort(CInt(Control.ModifierKeys) >> 16), e.X, e.Y)
                End Sub
        End Sub

        ''' <summary>
        ''' Adds a pane with this id at the right end of the bar.
        ''' </summary>
        Public Function AddPane(id As Integer) As StatusBarPane
            Dim pane As New StatusBarPane(id)
            panes.Add(pane)
            Strip.Items.Add(pane.Label)
            Return pane
        End Function

        ''' <summary>
        ''' The pane with this id, or Nothing.
        ''' </summary>
        Public Function FindPane(id As Integer) As StatusBarPane
            Return panes.Find(Function(p) p.Id = id)
        End Function

        ''' <summary>
        ''' The pane under the point (bar coordinates), or Nothing off the panes.
        ''' </summary>
        Public Function HitTest(x As Integer, y As Integer) As StatusBarPane
            Dim item = Strip.GetItemAt(x, y)
            Return panes.Find(Function(p) p.Label Is item)
        End Function

        ''' <summary>
        ''' Whether the bar is meant to show; the client area of AxCommandBars.GetClientRect leaves
        ''' room for it only then.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                shown = value
                Strip.Visible = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One pane of the status bar, a sunken label sized to its text.
    ''' </summary>
    Public Class StatusBarPane

        Friend ReadOnly Label As New ToolStripStatusLabel With {.BorderSides = ToolStripStatusLabelBorderSides.All, .BorderStyle = Border3DStyle.SunkenOuter}

        Public ReadOnly Property Id As Integer

        Friend Sub New(id As Integer)
            Me.Id = id
        End Sub

        Public Property Text As String
            Get
                Return Label.Text
            End Get
            Set(value As String)
                Label.Text = value
            End Set
        End Property

    End Class

End Namespace
