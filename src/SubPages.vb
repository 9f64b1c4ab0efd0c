Partial Public Class SubPages
    ' eckige Klammern in Methoden, Funktionen und Eigenschaften sind erlaubt
    Private Const thumbnailWidth As Integer = 200
        ''' <summary>
        ''' Height of each preview picture box. It also sets the page panel's height (168 + 10 + 30
        ''' = 208) and the number label's top (168 + 15 = 183), so changing it moves both.
        ''' </summary>
        Private Const thumbnailHeight As Integer = 168
    Private Const thumbnailMargin As Integer = 10
    ''' <summary>
    ''' Raised with the currentSelectedItems object itself, not a copy, so a listener that keeps it
    ''' will see the contents change on the next rebuild. Its items are ascending child indexes of
    ''' the highlighted panels.
    ''' </summary>
    Public Event indexChanged(ByVal indexes As ArrayList)
    Public Event rightClick()

    ''' <summary>
    ''' Child indexes into imagePanel.Controls. constructArraySelectedItems rebuilds this list from
    ''' each panel's BackColor, so the highlight colour is what decides selection, and the list only
    ''' mirrors it.
    ''' </summary>
    Public currentSelectedItems As New ArrayList
    ''' <summary>
    ''' A clone of the last reported selection, compared against the current one to decide whether
    ''' indexChanged fires.
    ''' </summary>
    Private previouscurrentSelectedItems As New ArrayList

    'imagePanel.Controls(x) sind untereinandergestapelte Panels
    'imagePanel.controls(x).controls(0) ist die PictureBox wo das Bild reinkommt
    'imagePanel.controls(x).controls(1) ist das Label wo die Seitennummer kommt

    Public multiSelect As Boolean = False
    ''' <summary>
    ''' A page counts as selected exactly when its panel's BackColor equals this value. Any code
    ''' that paints a panel with this colour therefore selects that page.
    ''' </summary>
    Private highlightSelectionColor As Color = Color.FromArgb(255, 51, 153, 255)

    ''' <summary>
    ''' A left press on the page panel maps to the panel's child index. Ctrl and Shift come from the
    ''' keyboard state at that moment, not from the event. Any other button only raises rightClick
    ''' and leaves the selection unchanged.
    ''' </summary>
    Private Sub surroundingPanel_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim shift As Boolean = False
        Dim ctrl As Boolean = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then ctrl = True
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then shift = True
            clicked(imagePanel.Controls.GetChildIndex(sender), shift, ctrl, False)
        Else
            RaiseEvent rightClick()
        End If
    End Sub
    ''' <summary>
    ''' Shared by the picture box and the number label. Here sender is the child control, so the
    ''' index of its parent panel is used.
    ''' </summary>
    Private Sub thumbnaillabel_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim shift As Boolean = False
        Dim ctrl As Boolean = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then ctrl = True
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then shift = True
            clicked(imagePanel.Controls.GetChildIndex(sender.parent), shift, ctrl, False)
        Else
            RaiseEvent rightClick()
        End If
    End Sub

    ''' <summary>
    ''' After both lists are reset, the rebuild finds nothing selected, which equals the empty
    ''' snapshot, so clearing never raises indexChanged.
    ''' </summary>
    Public Sub clear()
        For Each page As Control In imagePanel.Controls.Cast(Of Control).ToArray()
            page.Dispose()
        Next
        imagePanel.Controls.Clear()
        currentSelectedItems = New ArrayList
            previouscurrentSelectedItems = New ArrayList
            constructArraySelectedItems(True)
        End Sub
    ''' <summary>
    ''' id is a child index. The tag is always replaced, but the image only when bmp is given, so
    ''' passing Nothing keeps the old preview.
    ''' </summary>
    Public Sub updatePage(ByVal bmp As Bitmap, ByVal pp As Object, ByVal id As Integer)
        Dim tp As Panel = imagePanel.Controls.Item(id)
        tp.Tag = pp
        If Not IsNothing(bmp) Then
            CType(tp.Controls(0), PictureBox).BackgroundImage = bmp
        End If
    End Sub

    ''' <summary>
    ''' Child 0 of each panel must be the picture box and child 1 the number label, because every
    ''' other method reaches them by position. An afterPosition of -1 appends the page. Otherwise
    ''' the panel is appended and then moved to afterPosition + 1, e.g. 2 puts it at index 3 and
    ''' shifts later pages down.
    ''' </summary>
    Public Sub insertPage(ByVal bmp As Bitmap, ByVal pp As Object, ByVal focus As Boolean, ByVal afterPosition As Integer)
        Dim sp As New Panel
        sp.Width = 220
        sp.Height = thumbnailHeight + thumbnailMargin + 30
        Dim picbox As New PictureBox
        picbox.Width = thumbnailWidth
        picbox.Height = thumbnailHeight
        picbox.BackgroundImage = bmp
        picbox.Location = New Point(thumbnailMargin, thumbnailMargin)
        picbox.BackColor = Color.DarkGray
        picbox.BackgroundImageLayout = ImageLayout.None
        sp.Controls.Add(picbox)
        Dim l As New Label
        l.Font = New Drawing.Font("Microsoft Sans Serif", 10.25, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        l.ForeColor = Color.Black
        l.Location = New Point(0, thumbnailHeight + 15)
        l.Width = thumbnailWidth
        l.Height = 20
        l.TextAlign = ContentAlignment.TopCenter
        sp.Controls.Add(l)

        sp.Tag = pp
        ' The panel and both children each get a MouseDown handler, because a press on a child
        ' does not reach the panel.
        AddHandler sp.MouseDown, AddressOf surroundingPanel_Click
        AddHandler l.MouseDown, AddressOf thumbnaillabel_Click
        AddHandler picbox.MouseDown, AddressOf thumbnaillabel_Click

        ' The first page ever added is selected automatically. With focus set, the appended last
        ' page is selected instead.
        If afterPosition = -1 Then
            imagePanel.Controls.Add(sp)
            If imagePanel.Controls.Count = 1 Then clicked(0, False, False, True)
            If focus = True Then clicked(imagePanel.Controls.Count - 1, False, False, True)
        Else
            imagePanel.Controls.Add(sp)
            imagePanel.Controls.SetChildIndex(sp, afterPosition + 1)
            ' Selected pages after the new one have moved down, so the list is rebuilt.
            constructArraySelectedItems(False)
            If focus = True Then clicked(afterPosition + 1, False, False, True)
        End If
            ' Renumbering runs after the child order is final, so labels read 1..n in display
            ' order.
            imagePanel.ScrollControlIntoView(sp)
            renumberLabels()
        End Sub

    Public Sub bringFocusTo(i As Integer)
        clicked(i, False, False, True)
    End Sub
    ''' <summary>
    ''' Only recolours panels, then rebuilds currentSelectedItems from the colours and raises
    ''' indexChanged if the set changed. forceSingleSelect overrides multiSelect, so modifier keys
    ''' are ignored.
    ''' </summary>
    Public Sub clicked(ByVal i As Integer, ByVal shift As Boolean, ByVal ctrl As Boolean, forceSingleSelect As Boolean)
        Dim _multiSelect As Boolean = multiSelect
        If forceSingleSelect = True Then _multiSelect = False
        ' A plain click, or any click while multi-select is off, clears only the panels listed as
        ' selected and then highlights page i alone.
        If (_multiSelect = False) Or ((shift = False) And (ctrl = False)) Then
            For Each index As Integer In currentSelectedItems
                imagePanel.Controls.Item(index).BackColor = Color.Transparent
                CType(imagePanel.Controls.Item(index).Controls.Item(1), Label).ForeColor = Color.Black
            Next
            imagePanel.Controls.Item(i).BackColor = highlightSelectionColor
            CType(imagePanel.Controls.Item(i).Controls.Item(1), Label).ForeColor = Color.White
                imagePanel.ScrollControlIntoView(imagePanel.Controls.Item(i))
        End If
        ' Ctrl toggles page i, but the last remaining selected page is never unselected because of
        ' the Count > 1 test. If Shift is also held, the range step below then repaints every
        ' panel anyway.
        If _multiSelect = True And ctrl = True Then
            If imagePanel.Controls.Item(i).BackColor = highlightSelectionColor And currentSelectedItems.Count > 1 Then ' unselect if clicked again
                imagePanel.Controls.Item(i).BackColor = Color.Transparent
                CType(imagePanel.Controls.Item(i).Controls.Item(1), Label).ForeColor = Color.Black
            Else
                imagePanel.Controls.Item(i).BackColor = highlightSelectionColor
                CType(imagePanel.Controls.Item(i).Controls.Item(1), Label).ForeColor = Color.White
            End If
                imagePanel.ScrollControlIntoView(imagePanel.Controls.Item(i))
            End If
        ' The range runs from the first listed index, the lowest because the list is ascending, to
        ' i inclusive, and everything outside it is cleared. For example, with {2,5} selected, a
        ' shift-click on 7 selects 2..7, and on 0 selects 0..2.
        If _multiSelect = True And shift = True Then
                Dim changeFrom As Integer = Math.Min(i, currentSelectedItems.Item(0))
                Dim ChangeTo As Integer = Math.Max(i, currentSelectedItems.Item(0))
            For index As Integer = 0 To imagePanel.Controls.Count - 1
                If index >= changeFrom And index <= ChangeTo Then
                    imagePanel.Controls.Item(index).BackColor = highlightSelectionColor
                    CType(imagePanel.Controls.Item(index).Controls.Item(1), Label).ForeColor = Color.White
                Else
                    imagePanel.Controls.Item(index).BackColor = Color.Transparent
                    CType(imagePanel.Controls.Item(index).Controls.Item(1), Label).ForeColor = Color.Black
                End If
            Next
                imagePanel.ScrollControlIntoView(imagePanel.Controls.Item(ChangeTo))
            End If
            constructArraySelectedItems(True)
        End Sub

    ''' <summary>
    ''' This does nothing unless multiSelect is set. indexChanged fires only if some page was not
    ''' already selected.
    ''' </summary>
    Public Sub selectAll()
        If multiSelect = True Then
            For Each controlPanel As Panel In imagePanel.Controls
                CType(controlPanel.Controls.Item(1), Label).ForeColor = Color.Black
                controlPanel.BackColor = highlightSelectionColor
                CType(controlPanel.Controls.Item(1), Label).ForeColor = Color.White
            Next
            constructArraySelectedItems(True)
        End If
    End Sub

    ''' <summary>
    ''' Panels are walked in child order, so the list is always ascending. The snapshot is updated
    ''' even when doRaiseEvent is False, so a change made silently is not reported by a later call.
    ''' </summary>
    Private Sub constructArraySelectedItems(ByVal doRaiseEvent As Boolean)
        Dim a As Integer = 0
        currentSelectedItems.Clear()
        For Each controlPanel As Panel In imagePanel.Controls
            If controlPanel.BackColor = highlightSelectionColor Then
                currentSelectedItems.Add(a)
            End If
            a = a + 1
        Next
        ' SequenceEqual compares the boxed integers by value, not by reference.
        If (Not (currentSelectedItems.ToArray()).SequenceEqual(previouscurrentSelectedItems.ToArray())) Then
            If doRaiseEvent = True Then RaiseEvent indexChanged(currentSelectedItems)
            previouscurrentSelectedItems = currentSelectedItems.Clone()
        End If
    End Sub

    ''' <summary>
    ''' Numbers are 1-based display positions. Assigning n to Text uses VB's implicit
    ''' Integer-to-String conversion.
    ''' </summary>
    Private Sub renumberLabels()
        Dim n As Integer = 1
        For Each controlPanel As Panel In imagePanel.Controls
            CType(controlPanel.Controls.Item(1), Label).Text = n
            n = n + 1
        Next
    End Sub

        ''' <summary>
        ''' Removes the lowest selected page one at a time, re-deriving the selection after each
        ''' removal because later indexes shift down. It stops when one page is left, so the strip
        ''' never empties. For example, with five pages and {1,3} selected, index 1 is removed, the
        ''' old page 3 is now at index 2 and still highlighted, and it is removed next.
        ''' </summary>
        Public Sub deleteSelectedPages()
            Do
                If imagePanel.Controls.Count = 1 Or currentSelectedItems.Count < 1 Then Exit Do
                Dim id As Integer = currentSelectedItems(0)
                Dim ip As Control = imagePanel.Controls.Item(id)
                imagePanel.Controls.Remove(ip)
                ip.Dispose()
                renumberLabels()
                constructArraySelectedItems(False)
            Loop
            ' An empty selection means every selected page was deleted, so the first page is
            ' selected. Otherwise the loop stopped at the last page and the current selection is
            ' reported.
            If currentSelectedItems.Count = 0 Then
                clicked(0, False, False, True)
            Else
                RaiseEvent indexChanged(currentSelectedItems)
            End If
    End Sub


    ' GetCurrentPagePP / getpagePP : returns from the panel.tag
    Public Function getCurrentPagePP() As Object
        ' Returns the tag of the lowest selected page. At least one page must be selected.
        Return imagePanel.Controls.Item(currentSelectedItems(0)).Tag
    End Function

    Public Sub setTitle(ByVal s As String)
        Label1.Text = s
    End Sub

    Public Function getPagePP(ByVal i As Integer) As Object
        Return imagePanel.Controls.Item(i).Tag
    End Function

        ''' <summary>
        ''' Acts only with exactly one selected page that is not last. It swaps the page with its
        ''' neighbour, and because the moved panel keeps its highlight, the rebuild reports the new
        ''' index, e.g. {3} becomes {4}.
        ''' </summary>
        Public Sub moveCurrentPageDown()
            If currentSelectedItems.Count = 1 Then
                If currentSelectedItems.Item(0) < imagePanel.Controls.Count - 1 Then
                    Dim s1 As Panel = imagePanel.Controls().Item(currentSelectedItems.Item(0))
                    Dim s2 As Panel = imagePanel.Controls().Item(currentSelectedItems.Item(0) + 1)
                    Dim index1 As Integer = imagePanel.Controls.IndexOf(s1)
                    Dim index2 As Integer = imagePanel.Controls.IndexOf(s2)
                    imagePanel.Controls.SetChildIndex(s1, index2)
                    imagePanel.Controls.SetChildIndex(s2, index1)
                    imagePanel.ScrollControlIntoView(s1)
                    renumberLabels()
                    constructArraySelectedItems(True)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Mirror of moveCurrentPageDown: requires one selected page that is not first, and {3}
        ''' becomes {2}.
        ''' </summary>
        Public Sub moveCurrentPageUp()
            If currentSelectedItems.Count = 1 Then
                If currentSelectedItems.Item(0) > 0 Then
                    Dim s1 As Panel = imagePanel.Controls().Item(currentSelectedItems.Item(0))
                    Dim s2 As Panel = imagePanel.Controls().Item(currentSelectedItems.Item(0) - 1)
                    Dim index1 As Integer = imagePanel.Controls.IndexOf(s1)
                    Dim index2 As Integer = imagePanel.Controls.IndexOf(s2)
                    imagePanel.Controls.SetChildIndex(s1, index2)
                    imagePanel.Controls.SetChildIndex(s2, index1)
                    imagePanel.ScrollControlIntoView(s1)
                    renumberLabels()
                    constructArraySelectedItems(True)
                End If
            End If
        End Sub
        Public Function count() As Integer
        Return imagePanel.Controls.Count
    End Function

    ''' <summary>
    ''' The layout is chosen once, from whether the title is empty at load time. The designer sets
    ''' "-----", so the title bar shows unless setTitle("") runs before Load. With no title, the
    ''' label is hidden and the panel fills the control.
    ''' </summary>
    Private Sub SubPages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Label1.Text = "" Then
            Label1.Visible = False
            imagePanel.BackColor = Color.FromArgb(255, 255, 255, 255)
            imagePanel.Top = 0
            imagePanel.Left = 0
            imagePanel.Width = Me.ClientSize.Width
            imagePanel.Height = Me.ClientSize.Height
        Else
            Me.BackColor = Color.FromArgb(255, 41, 57, 85)
            imagePanel.BackColor = Color.FromArgb(255, 255, 255, 255)
            Label1.BackColor = Color.FromArgb(255, 77, 96, 130)
            Label1.ForeColor = Color.FromArgb(255, 255, 255, 255)
            Label1.Height = 18
            Label1.Top = 5
            Label1.Padding = New Padding(2, 2, 2, 2)
            Label1.Width = Me.ClientSize.Width
            ' The panel starts below the title and takes the rest of the height. Resize later
            ' relies on this Top value.
            imagePanel.Top = Label1.Height
            imagePanel.Left = 0
            imagePanel.Width = Me.ClientSize.Width
            imagePanel.Height = Me.ClientSize.Height - imagePanel.Top
        End If
    End Sub
    Private Sub SubPages_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Label1.Text = "" Then
            imagePanel.Width = Me.ClientSize.Width
            imagePanel.Height = Me.ClientSize.Height
        Else
            Label1.Width = Me.ClientSize.Width
            imagePanel.Width = Me.ClientSize.Width
            imagePanel.Height = Me.ClientSize.Height - imagePanel.Top
        End If
    End Sub
    ''' <summary>
    ''' Handles Label1's Paint but measures with the user control's ClientSize. The top, left and
    ''' right border lines are drawn in label coordinates, so only the part inside the label shows.
    ''' </summary>
    Private Sub SubPages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Label1.Paint
        If Not Label1.Text = "" Then
            Dim MyPen As New Pen(Color.FromArgb(255, 142, 155, 188))
            e.Graphics.DrawLine(MyPen, 0, 0, Me.ClientSize.Width, 0)
            e.Graphics.DrawLine(MyPen, 0, 0, 0, Me.ClientSize.Height)
            e.Graphics.DrawLine(MyPen, Me.ClientSize.Width - 1, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height)
            MyPen.Dispose()
        End If
    End Sub
End Class
