Imports LiteDB
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Form_Load must finish first, because it creates db and fills the Pages collection that every
''' selection handler queries. Decoded packets are gathered per magazine until the next header
''' packet of that magazine. The form holds the merged page in squashedPage and keeps lockRow beside
''' it.
''' </summary>
Public Class FormT42

    ''' <summary>
    ''' These per-magazine buffers are indexed by magazine number 1 to 8, so slots 0 and 9 stay
    ''' unused. t42_row holds rows 0 to 24 of the page being gathered.
    ''' </summary>
    Dim t42_pageNumber(9) As String
    Dim t42_row(9, 24) As String
    Dim t42_control(9) As Integer
    ''' <summary>
    ''' clearPage sets this True and any row 1 to 24 sets it False. A magazine that received only a
    ''' header therefore never stores a page.
    ''' </summary>
    Dim t42_isempty(9) As Boolean

    Private db As LiteDatabase
    ''' <summary>
    ''' This is indexed by the 3-bit check value from hamming_8_4_decode and gives the bit position
    ''' to flip in the even-parity case.
    ''' </summary>
    Private HAMMING_8_4_ERROR_MAPPING() As Integer = {1, 7, 5, 0, 3, 2, 4, 6}

    Dim file As StreamWriter
    Private teletextRenderer As TeletextRenderer
    Private WithEvents statusBarMain As New StatusBar
    Private currentFontSize As Integer
    Private formLoaded As Boolean = False
    ''' <summary>
    ''' The merged page, 25 rows of 40 characters, drawn in PictureBox1 and copied out by
    ''' addPage_Click.
    ''' </summary>
    Private squashedPage(24) As String
    Private Progressbar1 As New ProgressBar
    Private Button1 As New Button
    ''' <summary>
    ''' A True entry keeps that row of squashedPage unchanged when the selection is merged again.
    ''' Clicking the row in PictureBox1 toggles it.
    ''' </summary>
    Private lockRow(0 To 24) As Boolean
    Dim holdUpdate As Boolean = False
    ''' <summary>
    ''' This is an index into teletextRenderer.fontSizes, chosen in FormT42_Load so that 40 columns
    ''' fit in about 200 pixels.
    ''' </summary>
    Dim thumbnailFontSize As Integer

    ''' <summary>
    ''' One stored copy of a page. SubPages_indexChanged looks copies up by _id using the id value
    ''' handed to SubPages, so id must be the document key.
    ''' </summary>
    Class Page

        Public Property id As Integer
        Public Property pageNumber As String
        Public Property row As String()
        Public Property control As Integer

    End Class

    ''' <summary>
    ''' Data bits 1, 3, 5 and 7 become nibble bits 0 to 3. For example &amp;H15 has odd parity and
    ''' check 7, so it decodes to 0. &amp;H02 passes the same way and decodes to 1. Whenever either
    ''' branch sets an error, the function returns &amp;H3F instead of the nibble.
    ''' </summary>
    Private Function hamming_8_4_decode(ByVal b As Integer) As Integer
        Dim [error] As Integer = 0
        Dim bits(2) As Double
        Dim pb As Integer = parity(b)

        bits(0) = (get_bit(b, 0) Xor get_bit(b, 1) Xor get_bit(b, 5) Xor get_bit(b, 7))
        bits(1) = (get_bit(b, 1) Xor get_bit(b, 2) Xor get_bit(b, 3) Xor get_bit(b, 7))
        bits(2) = (get_bit(b, 1) Xor get_bit(b, 3) Xor get_bit(b, 4) Xor get_bit(b, 5))

        ' This packs the three check results into 0 to 7, where 7 means every check held.
        Dim check As Integer = CInt(bits(0)) << 2 Or CInt(bits(1)) << 1 Or CInt(bits(2))

        ' Odd parity with a failed check marks error 2, and even parity marks error 1.
        If (pb > 0) Then
            If (check <> 7) Then
                [error] = 2
            End If
        Else
            [error] = 1
            b = b Xor (1 << HAMMING_8_4_ERROR_MAPPING(check))
        End If

        Dim ret As Long = (get_bit(b, 7) << 3) Or (get_bit(b, 5) << 2) Or (get_bit(b, 3) << 1) Or get_bit(b, 1)

        If [error] > 0 Then
            Return &H3F
        Else
            Return CInt(ret)
        End If
    End Function

    ''' <summary>
    ''' The result is 1 when an odd number of the low eight bits are set, otherwise 0.
    ''' </summary>
    Private Function parity(ByVal b As Integer) As Double
        Return (get_bit(b, 0) Xor get_bit(b, 1) Xor get_bit(b, 2) Xor get_bit(b, 3) Xor get_bit(b, 4) Xor get_bit(b, 5) Xor get_bit(b, 6) Xor get_bit(b, 7))
    End Function

    Private Function get_bit(ByVal b As Integer, ByVal pos As Integer) As Integer
        Return (b >> pos) And 1
    End Function

    ''' <summary>
    ''' This is called once after the collection is dropped and before any insert. The pageNumber
    ''' index is what lets Query.All("pageNumber") return copies in page-number order.
    ''' </summary>
    Public Sub SetIndex()
        Dim col As LiteCollection(Of Page) = db.GetCollection(Of Page)("Pages")
        col.EnsureIndex(Function(x) x.id) 'this will not ensure a unique index
        col.EnsureIndex(Function(x) x.pageNumber) 'this will not ensure a unique index
    End Sub

    ''' <summary>
    ''' Handles one 42-byte packet. Bytes 0 and 1 carry the address. For example, nibbles 9 and 2
    ''' give magazine 9 And 7 = 1 and row (9 &gt;&gt; 3) Or (2 &lt;&lt; 1) = 5. If byte 1 fails to
    ''' decode, its &amp;H3F shifts to 126 and more, so the row exceeds 24 and the packet is
    ''' ignored.
    ''' </summary>
    Private Sub decode_teletext_line(ByVal bytes() As Byte)
        Dim i As Integer
        Dim b As Integer = hamming_8_4_decode(bytes(0))
        Dim magazine As Integer = b And 7
        If magazine = 0 Then
            magazine = 8
        End If

        Dim line_str As String = ""
        Dim line_str2 As String = ""
        Dim x As Integer = 0
        Dim row As Integer = (b >> 3)
        b = hamming_8_4_decode(bytes(1))
        row = row Or (b << 1)

        ' A header closes the page gathered so far for the same magazine. It is written to the
        ' database only if it has a number and at least one body row.
        If row = 0 Then
            ' New page
            If Not IsNothing(t42_pageNumber(magazine)) And Not t42_isempty(magazine) Then
                ' The rows are copied into a fresh array because clearPage reuses t42_row for the
                ' next page.
                Dim pagerows(24) As String

                For i = 0 To 24
                    pagerows(i) = t42_row(magazine, i)
                Next

                Dim page As Page = New Page() With {
                         .pageNumber = t42_pageNumber(magazine),
                         .control = t42_control(magazine),
                        .row = pagerows}

                Dim col As LiteCollection(Of Page) = db.GetCollection(Of Page)("Pages")
                col.Insert(page)
            End If

            clearPage(magazine)

            Dim subcode As Integer
            Dim control As Integer


            ' Bytes 2 and 3 give the units and tens nibbles of the page number. For example,
            ' nibble 0 in byte 2 and 1 in byte 3 give &H10.
            x = hamming_8_4_decode(bytes(3)) << 4 Or hamming_8_4_decode(bytes(2))

            ' The subcode takes 4 bits from byte 4, 3 bits from byte 5 at bit 4, 4 bits from byte
            ' 6 at bit 8 and 2 bits from byte 7 at bit 12. Control starts at zero and gathers the
            ' remaining bits.
            subcode = hamming_8_4_decode(bytes(4))
            b = hamming_8_4_decode(bytes(5))
            subcode = subcode Or ((b And 7) << 4)
            control = control Or ((b And 8) << 1)
            subcode = subcode Or (hamming_8_4_decode(bytes(6)) << 8)
            b = hamming_8_4_decode(bytes(7))
            subcode = subcode Or ((b And 3) << 12)
            ' For example, magazine 1, x &H10 and subcode 0 give "110_0000". hexPad never
            ' truncates, so an out-of-range value makes a longer key.
            t42_pageNumber(magazine) = magazine & hexPad(x, 2) & "_" & hexPad(subcode, 4)
            control = control Or ((b And 12) << 3)
            b = hamming_8_4_decode(bytes(8))
            control = control Or (b << 7)
            b = hamming_8_4_decode(bytes(9))
            control = control Or (b << 11)
            t42_control(magazine) = control

            ' Bytes 10 to 41 are the 32 header characters with bit 7 masked off. An 8-character
            ' page number before them makes row 0 exactly 40 columns.
            For i = 10 To 41
                line_str = line_str & Chr(bytes(i) And &H7F)
            Next
            t42_row(magazine, 0) = t42_pageNumber(magazine) & line_str

        ElseIf row <= 24 Then
            ' Decode rows
            t42_isempty(magazine) = False
            ' Body rows take all 40 characters from bytes 2 to 41. Rows above 24 are dropped.
            For i = 2 To 41
                line_str2 = line_str2 & Chr(bytes(i) And &H7F)
            Next
            t42_row(magazine, row) = line_str2

        End If

    End Sub

    ''' <summary>
    ''' Hex gives uppercase digits and PadLeft only widens. For example, hexPad(5, 4) is "0005" and
    ''' hexPad(&amp;H10, 2) is "10".
    ''' </summary>
    Private Function hexPad(ByVal n As Integer, length As Integer) As String
        Return Hex(n).PadLeft(length, "0")
    End Function

    Private Sub FormT42_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' This keeps the stored rows' spaces, since every column position matters when the copies
        ' are compared.
        BsonMapper.Global.TrimWhitespace = False

        teletextRenderer = New TeletextRenderer()

        For j As Integer = 0 To 24
            lockRow(j) = False
        Next

        TextBox1.Width = 100
        TextBox1.Height = 30
        TextBox1.Left = 0
        TextBox1.Top = 0

        ListBox1.Width = 100
        ListBox1.Left = 0
        ListBox1.Top = TextBox1.Height

        SplitContainer1.Top = 0
        SplitContainer1.Left = 100

        SubPages.multiSelect = True
        SubPages.setTitle("Copies")
        SubPages.BackColor = Control.DefaultBackColor
        SubPages.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
        SubPages.Dock = DockStyle.Fill

        ' The loop stops at the first size wider than 200 pixels for 40 columns, and the decrement
        ' steps back one. If no size is too wide, the loop ends at UBound + 1 and the result is
        ' UBound.
        For thumbnailFontSize = 1 To UBound(teletextRenderer.fontSizes, 1)
            If teletextRenderer.fontSizes(thumbnailFontSize).Width * 40 > 200 Then
                Exit For
            End If
        Next

        thumbnailFontSize = thumbnailFontSize - 1

        SplitContainer1.Panel1MinSize = 320

        ListBox1.DrawMode = DrawMode.OwnerDrawVariable
        Dim startupPath As String = Application.StartupPath

        ' This strips a trailing "\bin" so the dialog starts in the parent folder.
        If startupPath.EndsWith("\bin") Then
            startupPath = startupPath.Substring(0, startupPath.Length - 4)
        End If

        OpenFileDialog1.InitialDirectory = startupPath

        MinimumSize = New Size(500, 400)

        SplitContainer1.SplitterDistance = 320

        OpenFileDialog1.Title = "Open Teletext Stream File(s)"
        OpenFileDialog1.FileName = "*.t42"
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.Filter = "T42 Files|*.t42"

        ' Cancelling closes only this form.
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Me.Text = OpenFileDialog1.FileNames(0)
            Me.Show()

            ' A blank page with a wait message is shown while the files are read.
            For i = 0 To 24
                squashedPage(i) = Space(40)
            Next

            squashedPage(11) = "      Please wait, reading file...      "

            calculateCurrentFontSize()
            drawSquashedPage()

            statusBarMain.Name = "StatusBar"
            statusBarMain.ShowPanels = True

            Dim statusBarLoc As StatusBarPanel = New StatusBarPanel
            statusBarLoc.Name = "statusBarLoc"
            statusBarLoc.AutoSize = StatusBarPanelAutoSize.Contents
            statusBarMain.Panels.Add(statusBarLoc)

            Dim statusBarBut As StatusBarPanel = New StatusBarPanel
            statusBarBut.Name = "statusBarBut"
            statusBarBut.Style = StatusBarPanelStyle.OwnerDraw
            statusBarMain.Panels.Add(statusBarBut)

            Me.Controls.Add(Button1)
            Button1.Text = "Add page"
            ' The button and progress bar are parented to the status bar, and
            ' statusBarMain_DrawItem positions them over the owner-drawn panels.
            Button1.Parent = statusBarMain
            AddHandler Button1.Click, AddressOf addPage_Click

            Dim statusBarProg As StatusBarPanel = New StatusBarPanel
            statusBarProg.Name = "statusBarProg"
            statusBarProg.AutoSize = StatusBarPanelAutoSize.Spring
            statusBarProg.BorderStyle = StatusBarPanelBorderStyle.Sunken
            statusBarProg.Style = StatusBarPanelStyle.OwnerDraw
            statusBarProg.MinWidth = 50
            statusBarMain.Panels.Add(statusBarProg)

            Me.Controls.Add(Progressbar1)
            Progressbar1.Parent = statusBarMain

            Me.Controls.Add(statusBarMain)

            For i = 1 To 8
                clearPage(i)
            Next

            ' db.db is a relative path, so it resolves against the current working directory.
            ' Pages from every chosen file go into one collection.
            db = New LiteDatabase("db.db")
            db.DropCollection("Pages") ' Clean up from last time

            SetIndex()

            Progressbar1.Maximum = 100

            ' The summed file sizes let the progress value cover all selected files as one job.
            Dim total_bytes_size As Long = 0
            For i = 0 To OpenFileDialog1.FileNames.Length - 1
                total_bytes_size += My.Computer.FileSystem.GetFileInfo(OpenFileDialog1.FileNames(i)).Length
            Next

            Dim total_bytes_read As Long = 0

            For i = 0 To OpenFileDialog1.FileNames.Length - 1
                Using reader As BinaryReader = New BinaryReader(System.IO.File.Open(OpenFileDialog1.FileNames(i), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    Dim buffer(41) As Byte

                    While (reader.Read(buffer, 0, 42) > 0)

                        ' Packets whose first byte is 0 or &HFF are skipped and not counted, so
                        ' the bar can end below 100. For example, 4200 counted bytes out of 42000
                        ' sets the value to 10.
                        If (buffer(0) <> 0 And buffer(0) <> &HFF) Then
                            total_bytes_read += 42
                            Progressbar1.Value = total_bytes_read / total_bytes_size * 100
                            ' DoEvents lets the bar repaint during the read. Resize events raised
                            ' meanwhile do nothing while formLoaded is False.
                            Application.DoEvents()
                            decode_teletext_line(buffer)
                        End If
                    End While

                End Using

            Next

            ListBox1.SuspendLayout()

            Dim lastpageNumber As String = ""

            Dim col As LiteCollection(Of Page) = db.GetCollection(Of Page)("Pages")

            ' Index order puts copies of one page number next to each other, so comparing with the
            ' previous number adds each number once. For example, "110_0000", "110_0000",
            ' "111_0000" add two items.
            For Each page As Page In col.Find(Query.All("pageNumber"))
                If page.pageNumber <> lastpageNumber Then
                    ListBox1.Items.Add(page.pageNumber)
                End If
                lastpageNumber = page.pageNumber
            Next

            ' This raises SelectedIndexChanged, which fills the thumbnails. With no stored pages
            ' the list stays empty and nothing is selected.
            If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0

            ListBox1.PerformLayout()

            Progressbar1.Value = 0
            ' Paint, resize and splitter handlers act only once this is True.
            formLoaded = True

        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Panel 1 hosts Button1 and panel 2 hosts Progressbar1. Repositioning them on every draw makes
    ''' them follow the panel bounds as the bar resizes.
    ''' </summary>
    Private Sub statusBarMain_DrawItem(ByVal sender As Object, ByVal sbdevent As StatusBarDrawItemEventArgs) Handles statusBarMain.DrawItem

        Dim p As Integer = statusBarMain.Panels.IndexOf(sbdevent.Panel)

        Select Case p
            Case 1
                With Button1
                    .Location = New Point(sbdevent.Bounds.X, sbdevent.Bounds.Y)
                    .Size = New Size(sbdevent.Bounds.Width, sbdevent.Bounds.Height)
                    .Show()
                End With
            Case 2
                With Progressbar1
                    .Location = New Point(sbdevent.Bounds.X, sbdevent.Bounds.Y)
                    .Size = New Size(sbdevent.Bounds.Width, sbdevent.Bounds.Height)
                    .Show()
                End With
        End Select

    End Sub

    ''' <summary>
    ''' Rows are reset to empty strings rather than Nothing.
    ''' </summary>
    Private Sub clearPage(ByVal magazine As Integer)
        For i = 0 To 24
            t42_row(magazine, i) = ""
        Next
        t42_isempty(magazine) = True
    End Sub

    ''' <summary>
    ''' The rows go to FormMain.addT42page in a new array, so later merges or row edits here do not
    ''' change the array handed over.
    ''' </summary>
    Private Sub addPage_Click(sender As Object, e As EventArgs)
        Dim pagerows(24) As String

        Array.Copy(squashedPage, pagerows, squashedPage.Length)

        FormMain.addT42page(pagerows)
    End Sub

    Private Sub FormT42_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' db is opened only once files were chosen.
        If Not IsNothing(db) Then db.Dispose()
    End Sub

    ''' <summary>
    ''' Every stored copy of each selected page number becomes a thumbnail.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Cursor.Current = Cursors.WaitCursor

        SubPages.clear()

        Dim col As LiteCollection(Of Page) = db.GetCollection(Of Page)("Pages")

        For Each item As String In ListBox1.SelectedItems
            For Each page As Page In col.Find(Query.EQ("pageNumber", item.ToString()))

                Dim rows = page.row

                For i = 0 To 24
                    If IsNothing(rows(i)) Then
                        rows(i) = Space(40)
                    Else
                        ' This appends forty spaces so each row has at least 40 characters for the
                        ' renderer. Longer rows are not cut.
                        rows(i) = rows(i) & Space(40)
                    End If
                Next

                ' page.id travels with the thumbnail. SubPages_indexChanged later queries _id with
                ' the value getPagePP returns.
                SubPages.insertPage(teletextRenderer.generateBitmap(rows, thumbnailFontSize, 0, False, False, True, False, True, False, Nothing), page.id, False, -1)
            Next
        Next

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' KeyPreview is set in the designer, so Ctrl+A reaches the form even when a child control has
    ''' focus.
    ''' </summary>
    Private Sub FormT42_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.A And e.Control Then
            SubPages.selectAll()
        End If

    End Sub

    ''' <summary>
    ''' For each cell the character seen most often among the selected copies wins. For example,
    ''' 'A', 'A', 'B' gives 'A'. Because the comparison is strict, a tie goes to the lower character
    ''' code.
    ''' </summary>
    Private Sub SubPages_indexChanged(ByVal lst As ArrayList) Handles SubPages.indexChanged
        Cursor.Current = Cursors.WaitCursor

        ' Controls.Find ignores case, so "statusBar" matches statusBarMain, whose Name is
        ' "StatusBar".
        Dim statusBar As StatusBarPanel = CType(Me.Controls.Find("statusBar", True)(0), StatusBar).Panels("statusBarLoc")
        ' This shows the 1-based position of the first selected thumbnail, so item 0 of 12 reads
        ' "1 / 12".
        statusBar.Text = CInt(SubPages.currentSelectedItems(0)) + 1 & " / " & SubPages.count.ToString

        ' asciiMap(x, y, c) counts the copies having code c at column x of row y. Codes stay below
        ' 128 because decoding masks bit 7.
        Dim asciiMap(40, 25, 128) As Integer
        Dim col As LiteCollection(Of Page) = db.GetCollection(Of Page)("Pages")

        For y As Integer = 0 To 24
            For x As Integer = 0 To 39
                For z As Integer = 0 To 127
                    asciiMap(x, y, z) = 0
                Next
            Next
        Next

        For Each item As Integer In SubPages.currentSelectedItems
            For Each page As Page In col.Find(Query.EQ("_id", CInt(SubPages.getPagePP(item))))

                Dim rows = page.row

                For y As Integer = 0 To 24
                    If IsNothing(rows(y)) Then
                        rows(y) = Space(40)
                    Else
                        ' Rows are padded to 40 and only the first 40 columns are counted.
                        rows(y) = rows(y).PadRight(40, " ")
                    End If
                    For x As Integer = 0 To 39
                        asciiMap(x, y, Asc(Mid(rows(y), x + 1, 1))) = asciiMap(x, y, Asc(Mid(rows(y), x + 1, 1))) + 1
                    Next
                Next
            Next
        Next

        Dim bestValue As Integer
        Dim bestChar As Integer

        For y As Integer = 0 To 24
            ' Locked rows keep their earlier merged text, so they survive changes of selection.
            If Not lockRow(y) Then
                squashedPage(y) = ""

                For x As Integer = 0 To 39
                    bestValue = 0

                    For z As Integer = 0 To 127
                        If asciiMap(x, y, z) > bestValue Then
                            bestValue = asciiMap(x, y, z)
                            bestChar = z
                        End If
                    Next

                    squashedPage(y) = squashedPage(y) & Chr(bestChar)
                Next
            End If
        Next

        drawSquashedPage()
        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' PictureBox1 is resized to the bitmap, which calculateCurrentFontSize then centres.
    ''' </summary>
    Private Sub drawSquashedPage()
        Dim squashedBitmap As Bitmap = teletextRenderer.generateBitmap(squashedPage, currentFontSize, 0, False, False, True, False, True, False, Nothing)

        PictureBox1.Image = squashedBitmap
        PictureBox1.Width = squashedBitmap.Width
        PictureBox1.Height = squashedBitmap.Height
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Sizes from index 10 upward are tried until 40 columns or 25 rows overflow Panel1, then the
    ''' loop steps back one. For example, in a 320-pixel-wide panel a font 8 pixels wide fits
    ''' exactly and one 9 pixels wide stops the loop.
    ''' </summary>
    Private Sub calculateCurrentFontSize()

        SplitContainer1.Height = ClientSize.Height - statusBarMain.Height
        SplitContainer1.Width = ClientSize.Width - 100

        ListBox1.Height = SplitContainer1.Height - TextBox1.Height

        Dim i As Integer

        For i = 10 To UBound(teletextRenderer.fontSizes, 1)

            If teletextRenderer.fontSizes(i).Width * 40 > SplitContainer1.Panel1.Width Or teletextRenderer.fontSizes(i).Height * 25 > SplitContainer1.Panel1.Height Then
                Exit For
            End If

        Next

        i = i - 1

        currentFontSize = i

        drawSquashedPage()

        ' Fix truncates the centring offset, which turns negative when the page is larger than the
        ' panel.
        PictureBox1.Left = Fix((SplitContainer1.Panel1.Width / 2) - (PictureBox1.Width / 2))
        PictureBox1.Top = Fix((SplitContainer1.Panel1.Height / 2) - (PictureBox1.Height / 2))

    End Sub

    ''' <summary>
    ''' A line is drawn at each row boundary. Locked rows get a translucent grey band and a 4-pixel
    ''' blue mark at the left. For example, a height of 500 gives 20-pixel rows.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
        If formLoaded Then
            Dim i As Integer = 0
            Dim pen As Pen = New Pen(Color.FromArgb(128, 128, 128, 128))
            Dim brush1 As Brush = New SolidBrush(Color.FromArgb(128, 128, 128, 128))
            Dim brush2 As Brush = New SolidBrush(Color.FromArgb(255, 178, 191, 255))

            Dim max As Integer = PictureBox1.Height

            Dim row_height As Integer = Fix(PictureBox1.Height / 25)

            For x = 0 To max Step row_height
                e.Graphics.DrawLine(pen, 0, x, PictureBox1.Width, x)

                If i < 25 Then
                    If lockRow(i) Then
                        e.Graphics.FillRectangle(brush1, 0, x, PictureBox1.Width, PictureBox1.Height \ 25)
                        e.Graphics.FillRectangle(brush2, 0, x, 4, PictureBox1.Height \ 25)
                    End If
                End If

                i = i + 1
            Next

            pen.Dispose()
            brush1.Dispose()
            brush2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' This only scrolls the first item beginning with the typed text into view and does not select
    ''' it.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ListBox1.TopIndex = ListBox1.FindString(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' The click height maps to a row. For example, y 130 in a 500-pixel picture gives Fix(6.5) =
    ''' 6. The lock takes effect at the next merge.
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        lockRow(Fix((e.Location.Y / PictureBox1.Height) * 25)) = Not lockRow(Fix((e.Location.Y / PictureBox1.Height) * 25))
        PictureBox1.Refresh()
    End Sub

    ''' <summary>
    ''' This refits the font to the new client size. It waits for formLoaded because DoEvents during
    ''' loading can raise resizes early.
    ''' </summary>
    Private Sub FormT42_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If formLoaded Then
            calculateCurrentFontSize()
            PictureBox1.Invalidate()
        End If
    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        If formLoaded Then
            calculateCurrentFontSize()
            PictureBox1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Unselected items alternate shading by the magazine digit. For example, "210_0000" starts
    ''' with 2, which is even, so it gets WhiteSmoke, while odd magazines get White.
    ''' </summary>
    Private Sub listBox1_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        Dim Selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
        Dim Drawn As Color

        If e.Index > -1 Then
            Dim str As String = ListBox1.Items.Item(e.Index).ToString
            Drawn = If(Selected, SystemColors.Highlight, If(CInt(str.Substring(0, 1)) Mod 2 = 0, Color.WhiteSmoke, Color.White))

            Dim BackColor As New SolidBrush(Drawn)
            Dim ForeColor As New SolidBrush(e.ForeColor)

            e.Graphics.FillRectangle(BackColor, e.Bounds)
            e.Graphics.DrawString(str, e.Font, ForeColor, e.Bounds, StringFormat.GenericDefault)

            BackColor.Dispose()
            ForeColor.Dispose()
        End If

        e.DrawFocusRectangle()
    End Sub

End Class
