' Stands in for AxXtremeCommandBars, the Windows Forms wrapper of the Codejock CommandBars ActiveX
' control, which cannot be had here. The bars come from a plain XML file (LoadDesignerBars) instead
' of the control's designer data, and are shown with a MenuStrip, a ToolStrip and a StatusStrip
' docked in the parent form; commands and their states reach the form through the Execute and
' UpdateEvent events as with the control. Only the members the editor calls are here.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports XtremeCommandBars

Namespace AxXtremeCommandBars

    ''' <summary>
    ''' Arguments of AxCommandBars.Execute: the control that was clicked.
    ''' </summary>
    Public Class _DCommandBarsEvents_ExecuteEvent
        Public control As CommandBarControl

        Public Sub New(control As CommandBarControl)
            Me.control = control
        End Sub
    End Class

    ''' <summary>
    ''' Arguments of AxCommandBars.UpdateEvent: the control whose Enabled and Checked the handler sets.
    ''' </summary>
    Public Class _DCommandBarsEvents_UpdateEvent
        Public control As CommandBarControl

        Public Sub New(control As CommandBarControl)
            Me.control = control
        End Sub
    End Class

    ''' <summary>
    ''' The command bars of a form: its menu bar, Standard toolbar and status bar, the designer's
    ''' context menus, and the recent file list. The control itself stays hidden.
    ''' </summary>
    Public Class AxCommandBars
        Inherits Control
        Implements ISupportInitialize

        Private menuBar As CommandBar
        Private toolBar As CommandBar
        Private popup As CommandBar
        ''' <summary>
        ''' The toolbar buttons, updated while the application is idle.
        ''' </summary>
        Private ReadOnly idleControls As New List(Of CommandBarControl)
        ''' <summary>
        ''' The menu items by their shortcut keys, which FormKeyDown runs.
        ''' </summary>
        Private ReadOnly shortcuts As New Dictionary(Of Keys, CommandBarControl)
        Private clientArea As Rectangle

        ''' <summary>
        ''' Raised when a control is clicked or its shortcut pressed, or by CommandBarControl.Execute.
        ''' </summary>
        Public Event Execute(sender As Object, e As _DCommandBarsEvents_ExecuteEvent)
        ''' <summary>
        ''' Raised for each control of a menu or popup just before it opens, and for the toolbar
        ''' buttons while the application is idle, and for a menu item before its shortcut runs it.
        ''' </summary>
        Public Event UpdateEvent(sender As Object, e As _DCommandBarsEvents_UpdateEvent)
        ''' <summary>
        ''' Raised when the area GetClientRect gives changes.
        ''' </summary>
        Public Event ResizeEvent(sender As Object, e As EventArgs)

        ''' <summary>
        ''' The ActiveX control's saved designer state; nothing reads it here, the bars come from
        ''' LoadDesignerBars.
        ''' </summary>
        Public Property OcxState As AxHost.State

        Public ReadOnly Property StatusBar As New StatusBar
        Public ReadOnly Property RecentFileList As New RecentFileList
        ''' <summary>
        ''' The top-level controls of every bar loaded by LoadDesignerBars, menu bar first; Find
        ''' searches their popups as well.
        ''' </summary>
        Public ReadOnly Property DesignerControls As New CommandBarControls

        Public Sub New()
            Visible = False
            AddHandler Application.Idle, AddressOf UpdateIdleControls
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler Application.Idle, AddressOf UpdateIdleControls
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Nothing to defer: the bars are built by LoadDesignerBars.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Nothing to finish, as for BeginInit.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Builds the bars from the XML file and docks them in the parent form. The root holds a
        ''' menubar, a toolbar and a contextmenus element; in them a popup (id optional, caption)
        ''' holds further elements, a control (id, caption, optional shortcut such as "Ctrl+N") is a
        ''' command, a separator starts a group, and recentfiles marks where the recent files go.
        ''' The context menus are never shown themselves; DesignerControls.Find gives their popups.
        ''' </summary>
        Public Sub LoadDesignerBars(fileName As String)
            Dim root = XDocument.Load(fileName).Root
            menuBar = New CommandBar(Me, New AltMenuStrip)
            toolBar = New CommandBar(Me, New ToolStrip With {.Text = root.<toolbar>.@caption})
            Dim contextMenus As New CommandBar(Me, New ContextMenuStrip)
            LoadControls(menuBar, root.<menubar>(0))
            LoadControls(toolBar, root.<toolbar>(0))
            LoadControls(contextMenus, root.<contextmenus>(0))
            For Each bar In {menuBar, toolBar, contextMenus}
                DesignerControls.List.AddRange(bar.Controls.List)
            Next
            idleControls.AddRange(toolBar.Controls.List)

            ' The last control added docks outermost: the menu bar above the toolbar.
            Dim form = DirectCast(Parent, Form)
            form.Controls.Add(toolBar.Strip)
            form.Controls.Add(menuBar.Strip)
            form.Controls.Add(StatusBar.Strip)
            form.MainMenuStrip = DirectCast(menuBar.Strip, MenuStrip)
            form.KeyPreview = True
            AddHandler form.KeyDown, AddressOf FormKeyDown
            AddHandler form.Layout, AddressOf CheckClientArea
            CheckClientArea(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Runs the menu item whose shortcut was pressed, as a click on it would after its menu's
        ''' update: the item is updated first and runs only when enabled. Done here rather than by the
        ''' menu strip, whose shortcut handling Mono lacks and which would act on stale states.
        ''' </summary>
        Private Sub FormKeyDown(sender As Object, e As KeyEventArgs)
            Dim c As CommandBarControl = Nothing
            If Not shortcuts.TryGetValue(e.KeyData, c) Then Exit Sub
            e.Handled = True
            e.SuppressKeyPress = True
            UpdateControls({c})
            If c.Enabled Then c.Execute()
        End Sub

        ''' <summary>
        ''' Adds the controls that element's children describe to bar, popups with their own.
        ''' </summary>
        Private Sub LoadControls(bar As CommandBar, element As XElement)
            Dim beginGroup = False
            For Each e In element.Elements()
                Select Case e.Name.LocalName
                    Case "separator"
                        beginGroup = True
                    Case "recentfiles"
                        RecentFileList.Place(bar)
                    Case Else
                        Dim c = bar.Add(CInt(Val(e.@id)), e.@caption, e.Name.LocalName = "popup", beginGroup)
                        beginGroup = False
                        If e.@shortcut IsNot Nothing Then
                            DirectCast(c.Item, ToolStripMenuItem).ShortcutKeyDisplayString = e.@shortcut
                            shortcuts.Add(CType(New KeysConverter().ConvertFromInvariantString(e.@shortcut), Keys), c)
                        End If
                        If c.CommandBar IsNot Nothing Then LoadControls(c.CommandBar, e)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Puts back the recent files kept by SaveCommandBars under this registry key.
        ''' </summary>
        Public Sub LoadCommandBars(product As String, section As String, key As String)
            Dim files = GetSetting(product, section, key, "").Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            For Each file In files.Reverse()
                RecentFileList.Add(file)
            Next
        End Sub

        ''' <summary>
        ''' Keeps the recent files, newest first and separated by |, under this registry key.
        ''' </summary>
        Public Sub SaveCommandBars(product As String, section As String, key As String)
            SaveSetting(product, section, key, String.Join("|", RecentFileList.Files))
        End Sub

        ''' <summary>
        ''' Starts a new, empty popup bar, to be filled with CommandBarControl.Copy and shown with
        ''' ShowPopup; the previous one is disposed. Only xtpBarPopup is made.
        ''' </summary>
        Public Function Add(title As String, position As XTPBarPosition) As CommandBar
            If popup IsNot Nothing Then popup.Strip.Dispose()
            popup = New CommandBar(Me, New ContextMenuStrip With {.Text = title})
            Return popup
        End Function

        ''' <summary>
        ''' The parent's client area less the menu bar and toolbar at the top and the status bar at
        ''' the bottom while it is visible.
        ''' </summary>
        Public Sub GetClientRect(ByRef left As Integer, ByRef top As Integer, ByRef right As Integer, ByRef bottom As Integer)
            Dim r = ComputeClientArea()
            left = r.Left
            top = r.Top
            right = r.Right
            bottom = r.Bottom
        End Sub

        Private Function ComputeClientArea() As Rectangle
            Dim size = Parent.ClientSize
            Dim top = menuBar.Strip.Height + toolBar.Strip.Height
            Dim bottom = size.Height - If(StatusBar.Visible, StatusBar.Strip.Height, 0)
            Return New Rectangle(0, top, size.Width, Math.Max(bottom - top, 0))
        End Function

        ''' <summary>
        ''' Raises ResizeEvent when the parent's layout changed the client area.
        ''' </summary>
        Private Sub CheckClientArea(sender As Object, e As LayoutEventArgs)
            Dim r = ComputeClientArea()
            If r <> clientArea Then
                clientArea = r
                RaiseEvent ResizeEvent(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' A menu bar that opens a menu for Alt with its letter only: the form takes plain letters as
        ''' typing, but Mono's menu strip would take them as menu mnemonics.
        ''' </summary>
        Private Class AltMenuStrip
            Inherits MenuStrip

            Protected Overrides Function ProcessMnemonic(charCode As Char) As Boolean
                Return (ModifierKeys And Keys.Alt) = Keys.Alt AndAlso MyBase.ProcessMnemonic(charCode)
            End Function
        End Class

        Friend Sub UpdateControls(controls As IEnumerable(Of CommandBarControl))
            For Each c In controls
                RaiseEvent UpdateEvent(Me, New _DCommandBarsEvents_UpdateEvent(c))
            Next
        End Sub

        Private Sub UpdateIdleControls(sender As Object, e As EventArgs)
            UpdateControls(idleControls)
        End Sub

        Friend Sub RaiseExecute(c As CommandBarControl)
            RaiseEvent Execute(Me, New _DCommandBarsEvents_ExecuteEvent(c))
        End Sub

    End Class

End Namespace
