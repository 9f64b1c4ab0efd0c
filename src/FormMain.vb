Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text
Imports XtremeCommandBars

Partial Public Class FormMain

    ' GDI32 declarations
    Private Declare Function ExtFloodFill Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer, ByVal wFillType As UInt32) As Boolean
    ''' <summary>
    ''' GDI entry points used by FloodFill (memory device contexts, a DIB section, a pattern brush
    ''' and the flood fill itself) and by the text tool in draw2 (font creation, text colour,
    ''' background mode and TextOut).
    ''' </summary>
    Private Declare Function SetBkMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nBkMode As Integer) As Long
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As System.IntPtr) As Boolean
    Private Declare Function SelectObject Lib "gdi32" (ByVal hdc As System.IntPtr, ByVal hObject As IntPtr) As System.IntPtr
    Private Declare Function GetPixel Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer) As Integer
    Private Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Private Declare Function CreatePatternBrush Lib "gdi32" (ByVal hBmp As IntPtr) As IntPtr
    Private Declare Function SetTextColor Lib "gdi32" (ByVal hdc As IntPtr, ByVal crColor As Integer) As UInteger
    Private Declare Function CreateFont Lib "gdi32" Alias "CreateFontA" (ByVal H As Integer, ByVal W As Integer, ByVal E As Integer, ByVal O As Integer, ByVal p4 As Integer, ByVal I As Integer, ByVal u As Integer, ByVal S As Integer, ByVal C As Integer, ByVal OP As Integer, ByVal CP As Integer, ByVal Q As Integer, ByVal PAF As Integer, ByVal F As String) As Integer
    Private Declare Function BitBlt Lib "gdi32" (ByVal hdcDest As System.IntPtr, ByVal nXDest As Int32, ByVal nYDest As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hdcSrc As System.IntPtr, ByVal nXSrc As Int32, ByVal nYSrc As Int32, ByVal dwRop As Integer) As Boolean
    Private Declare Function SetBkColor Lib "gdi32" (ByVal hdc As IntPtr, ByVal crColor As Integer) As UInteger
    Private Declare Function GdiFlush Lib "gdi32" () As Integer
    Private Declare Function CreateDIBSection Lib "gdi32" (ByVal hdc As IntPtr, ByRef pBitmapInfo As BITMAPINFOHEADER, ByVal un As Integer, ByRef lplpVoid As IntPtr, ByVal handle As Integer, ByVal dw As Integer) As System.IntPtr
    Private Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Integer
    Private Declare Unicode Function TextOut Lib "gdi32" Alias "TextOutW" (ByVal hdc As IntPtr, ByVal nXStart As Integer, ByVal nYStart As Integer, ByVal lpString As String, ByVal cbString As Integer) As Integer

    Private Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure

    ''' <summary>
    ''' Passed by reference to CreateDIBSection, so the field order and sizes follow the Win32
    ''' header layout; FloodFill sets only size, width, height, planes and bit count and leaves the
    ''' rest zero.
    ''' </summary>
    Private Structure BITMAPINFOHEADER
        Public biSize As Integer
        Public biWidth As Integer
        Public biHeight As Integer
        Public biPlanes As Short
        Public biBitCount As Short
        Public biCompression As Integer
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Structure

    ''' <summary>
    ''' Created anew for each animated GIF export and disposed afterwards; its OnFileOk handler
    ''' stores the frame delay typed into the dialog's extra edit box at index 0, where the Execute
    ''' handler reads it after the dialog closes.
    ''' </summary>
    Private WithEvents SaveANIGIFDialog1 As IISaveFileDialog

    ''' <summary>
    ''' Holds every subpage's properties and thumbnail. Its indexChanged event reloads the editing
    ''' grid from the chosen subpage, and its rightClick event opens the subpage popup menu.
    ''' </summary>
    Private WithEvents subpageList As New SubPages

    Private Sub StatusBar_MouseDownEvent(ByVal Button As Short, ByVal Shift As Short, _
        ByVal x As Integer, ByVal y As Integer)

        ' Show a pop-up menu when right mouse button is pressed.
        If Button = 2 Then
            Dim PopUp As StatusBarPane
            ' Only a right click that lands on a status bar pane opens the menu; clicks elsewhere
            ' on the bar do nothing.
            PopUp = CommandBars.StatusBar.HitTest(x, y)
            If Not PopUp Is Nothing Then
                showPopupMenu(ID_CONTEXTMENUTELETEXTCODES)
            End If
        End If
    End Sub

    Private Sub SubPages_rightClick() Handles subpageList.rightClick
        showPopupMenu(ID_CONTEXTMENUSUBPAGES)
    End Sub

    Private Sub showPopupMenu(id As Integer)

        ' Looks up the designer-defined bar with this id and copies each of its controls into a
        ' fresh popup bar, so the popup is rebuilt on every call and the designer bar itself is
        ' never shown.
        Dim designerControl = CommandBars.DesignerControls.Find(, id)
        Dim popup = CommandBars.Add("Popup", XTPBarPosition.xtpBarPopup)
        For Each cbc As CommandBarControl In designerControl.CommandBar.Controls
            cbc.Copy(popup)
        Next
        popup.ShowPopup()

    End Sub

    ''' <summary>
    ''' Half-transparent grey, so grid lines drawn over the page in PictureBox1_Paint let the
    ''' characters show through.
    ''' </summary>
    Private gridPen As New Pen(Color.FromArgb(128, 128, 128, 128))
    ''' <summary>
    ''' Renders 25 row strings into a bitmap whose Tag carries the per-cell properties array; the
    ''' editing view, thumbnails, printing and every export are produced by it.
    ''' </summary>
    Private renderer As TeletextRenderer
    ''' <summary>
    ''' History of whole-page snapshots, each taken with ArrayCopyRow after an edit; only row text
    ''' is recorded, not subpage properties or the character set, and loadData and a subpage switch
    ''' clear it, leaving the page then in view as its first item.
    ''' </summary>
    Private urc As New UndoRedoClass(Of String())
    ''' <summary>
    ''' The most recent code below 32 written through setValueAtCursorLocation; Shift-click and
    ''' Shift-drag stamp it into cells, and it is 0 until a control code has been entered.
    ''' </summary>
    Private keepLastControlCode As Integer

    ''' <summary>
    ''' Exchange areas shared with the modal dialogs: the editor reads them after ShowDialog returns
    ''' OK, and sets propertiesDialogReturns.pp and patternDialogReturns.thickness itself before
    ''' showing the matching dialog.
    ''' </summary>
    Public fontDialogReturns As fontDialogReturned
    Public patternDialogReturns As patternDialogReturned
    Public lineDialogReturns As lineDialogReturned
    Public newDialogReturns As newDialogReturned
    Public propertiesDialogReturns As propertiesDialogReturned
    Public fastextDialogReturns As fastextDialogReturned

    ''' <summary>
    ''' True only while doUndo or doRedo is running; updateUndoBufferAfterOperation records no
    ''' snapshot while it is set.
    ''' </summary>
    Private noAdd As Boolean = False

    ''' <summary>
    ''' State of the current mouse gesture. With no tool the snap unit is one cell (canvas width/40,
    ''' height/25); setupBeforeDrawing switches it to one mosaic pixel (width/80, height/75), so
    ''' selectedRect and mouseDownPos are canvas pixels snapped to whichever grid is active.
    ''' </summary>
    Public Structure dragRectangle
        Public mouseDownPos As Point
        Public mouseDownLocation As Point
        Public selectionBrush As Brush
        Public framePen As Pen
        Public drawPen As Pen
        Public snapWidth As Single
        Public snapHeight As Single
        Public drawDrag As Boolean
        Public selectedRect As Rectangle
        ''' <summary>
        ''' Quadrant of the pointer relative to the mouse-down point: 1 up-left, 2 up-right, 3
        ''' down-left, 4 down-right. draw2 uses it to start lines at the mouse-down corner and to
        ''' put the pixel brush at the pointer corner.
        ''' </summary>
        Public reverseType As Integer
    End Structure

    Private currentDrag As dragRectangle

    ''' <summary>
    ''' Also the registry key used by GetSetting, SaveSetting and SaveCommandBars, so renaming it
    ''' makes previously stored settings unreachable.
    ''' </summary>
    Public Const APP_NAME As String = "tt-edit"

    ''' <summary>
    ''' Set on the first edit after a load, save or New (which also adds * to the title) and cleared
    ''' by SaveData, loadData and New; DataSafe checks it before anything that would discard the
    ''' page.
    ''' </summary>
    Private m_DataDirty As Boolean
    ''' <summary>
    ''' Nothing for a page that has never been saved, in which case Save behaves like Save As.
    ''' </summary>
    Public m_FileName As String

    ''' <summary>
    ''' Toggled by Escape; while set, the next typed key is turned into a control code by
    ''' FormMain_KeyPress and the flag clears.
    ''' </summary>
    Private escapePressed As Boolean = False
    Private insertPressed As Boolean = False
    Private currentFontSize As Integer
    ''' <summary>
    ''' Pixel size of one character cell at currentFontSize; mouse positions are divided by these to
    ''' find a cell, and the cursor box is placed with them.
    ''' </summary>
    Private rowHeight As Integer
    Private columnWidth As Integer
    ''' <summary>
    ''' Cell under the text cursor, column 0–39 and row 0–24, used directly to index row and
    ''' charProps; updateCursorPosition wraps them after every move.
    ''' </summary>
    Private cursorX As Integer
    Private cursorY As Integer
    ''' <summary>
    ''' Counts 0–3 on the blink timer; drawPage passes blinkStatus &gt; 2 as the renderer's
    ''' blink-phase flag, so the alternate phase is shown for one tick in four.
    ''' </summary>
    Private blinkStatus As Integer = 0

    ''' <summary>
    ''' The page being edited: 25 strings of 40 characters, row 0 being the header. Edits assign
    ''' into these with Mid, which never changes a string's length, so every element must already
    ''' hold 40 characters.
    ''' </summary>
    Private row(24) As String
    ''' <summary>
    ''' Snapshot taken when a drawing tool is armed and after each completed stroke; draw copies it
    ''' back into row before rendering the shape again, so successive drag previews replace each
    ''' other rather than piling up.
    ''' </summary>
    Private rowBeforeDraw(24) As String
    ''' <summary>
    ''' Whole-page snapshot made by copy or cut; doPaste reads only the cells inside the copied
    ''' bounds from it, so edits made after copying do not change what gets pasted.
    ''' </summary>
    Private copyRow(24) As String

    ''' <summary>
    ''' Per-cell properties of the last render, taken from the bitmap Tag and indexed (column, row).
    ''' A mosaic value of -1 marks a cell not in graphics mode; otherwise it holds the cell's
    ''' six-bit sixel pattern as drawPixelBitmap reads it.
    ''' </summary>
    Private charProps(40, 24) As TeletextRenderer.characterProperties
    ''' <summary>
    ''' Copy of charProps from the moment the drawing snapshot was taken, restored by draw so
    ''' bitmapToTeletext decides mosaic cells by the page as it was before the stroke.
    ''' </summary>
    Private charpropsBeforeDraw(40, 24) As TeletextRenderer.characterProperties

    ''' <summary>
    ''' Names for codes 0–31, shown in status bar pane 5 when the cursor sits on a control code.
    ''' </summary>
    Private teletextCode(32) As String

    ''' <summary>
    ''' When False, drawPage blanks row 0 in the data itself, so the cleared header is also what
    ''' reaches the subpage and later saves.
    ''' </summary>
    Private showHeader As Boolean = True
    ''' <summary>
    ''' View options read from the registry when the form is constructed and written back in
    ''' FormMain_Closing; GetSetting returns text that VB converts to Boolean.
    ''' </summary>
    Private allowBlack As Boolean = GetSetting(APP_NAME, "Settings", "allowBlack", "true")
    Private showHiddenInfo As Boolean = GetSetting(APP_NAME, "Settings", "showHiddenInfo", "false")
    Private showGrid As Boolean = GetSetting(APP_NAME, "Settings", "showGrid", "false")
    Private showBox As Boolean = GetSetting(APP_NAME, "Settings", "showBox", "false")
    Private showScanlines As Boolean = GetSetting(APP_NAME, "Settings", "showScanlines", "false")
    Private showControlCodes As Boolean = GetSetting(APP_NAME, "Settings", "showControlCodes", "false")

    Private mainStatusBar As XtremeCommandBars.StatusBar
    ''' <summary>
    ''' The splitter handlers do nothing until this is True, so layout events during startup do not
    ''' try to size the page.
    ''' </summary>
    Private formLoaded As Boolean = False

    ''' <summary>
    ''' Active tool: empty for text editing and selection, otherwise pixel, line, rectangle, circle,
    ''' fill or text, or a "more" variant configured through a dialog. updateCursorPosition,
    ''' clearSelection and Escape reset it to empty.
    ''' </summary>
    Private drawType As String
    ''' <summary>
    ''' Read by CommandBars_UpdateEvent to enable the undo and redo commands; set from urc after
    ''' each recorded edit, undo or redo.
    ''' </summary>
    Private undoEnabled As Boolean = False
    Private redoEnabled As Boolean = False
    Private saveEnabled As Boolean = False
    Private saveAsEnabled As Boolean = False
    ''' <summary>
    ''' Selected cells, inclusive, as 0-based column and row; textStartSelectionX = -1 means no
    ''' selection, and most commands test only that field.
    ''' </summary>
    Private textStartSelectionX As Integer = -1
    Private textStartSelectionY As Integer = -1
    Private textEndSelectionX As Integer = -1
    Private textEndSelectionY As Integer = -1
    ''' <summary>
    ''' Bounds of the block captured by doCopy or doCut, kept apart from the live selection so the
    ''' selection can change before pasting.
    ''' </summary>
    Private copyTextStartSelectionX As Integer = -1
    Private copyTextStartSelectionY As Integer = -1
    Private copytextEndSelectionX As Integer = -1
    Private copytextEndSelectionY As Integer = -1

    ''' <summary>
    ''' National option index handed to every render; set from the online hash's first field and
    ''' from PS bits on a subpage switch, and written back into exported links.
    ''' </summary>
    Private charSet As Integer = 0
    ''' <summary>
    ''' Exact ARGB values that bitmapToTeletext and moveMosaics compare GetPixel results against, so
    ''' the 80×72 canvas must contain only these two colours.
    ''' </summary>
    Private colorWhite As Color = System.Drawing.Color.FromArgb(255, 255, 255, 255)
    Private colorBlack As Color = System.Drawing.Color.FromArgb(255, 0, 0, 0)

    ''' <summary>
    ''' The same white as a GDI COLORREF, for SetTextColor.
    ''' </summary>
    Private colorWhiteWin32 As Integer = 16777215

    ''' <summary>
    ''' Renderer size index for subpage thumbnails, used wherever a subpage bitmap is rebuilt.
    ''' </summary>
    Public thumbnailFontSize As Integer
    ''' <summary>
    ''' Recomputed by each drawPage as cursorY &lt;&gt; 0 and passed with interpretDictionary to the
    ''' renderer, so the renderer receives False whenever the cursor is on the header row.
    ''' </summary>
    Private interpretCodes As Boolean
    ''' <summary>
    ''' Placeholder keys mapped to the current time or date, rebuilt on every cursor tick.
    ''' </summary>
    Private interpretDictionary As New Dictionary(Of String, String)

    ''' <summary>
    ''' A System.Timers.Timer, whose Elapsed events can arrive on a thread-pool thread; that is why
    ''' drawPage checks InvokeRequired.
    ''' </summary>
    Private blinkTimer As System.Timers.Timer

    ''' <summary>
    ''' 80×72 picture of the page's mosaic pixels, two columns and three rows per cell, taken before
    ''' the stroke; draw starts every preview from it.
    ''' </summary>
    Private rowBeforeDrawBMP As Bitmap
    Private HDCInitialImage As IntPtr

    ''' <summary>
    ''' Sets going what the rest of the form expects: the renderer and thumbnail size (chosen as
    ''' FormT42 chooses its own), the timers, the code names for status pane 5, the selection
    ''' pens, the subpage strip, the command bars with their status panes, the saved window
    ''' placement, the scanline overlay (forwarding the mouse to the page beneath) and a blank page.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        renderer = New TeletextRenderer
        For thumbnailFontSize = 1 To UBound(renderer.fontSizes)
            If renderer.fontSizes(thumbnailFontSize).Width * 40 > 200 Then Exit For
        Next
        thumbnailFontSize = thumbnailFontSize - 1

        blinkTimer = New System.Timers.Timer(333.25)
        AddHandler blinkTimer.Elapsed, AddressOf BlinkTimerElapsed
        cursorBlinkTimer.Interval = 500

        teletextCode = Split("Alpha Black,Alpha Red,Alpha Green,Alpha Yellow,Alpha Blue,Alpha Magenta,Alpha Cyan,Alpha White,Flash,Steady,End Box,Start Box,Normal Size,Double Height,Double Width,Double Size,Mosaic Black,Mosaic Red,Mosaic Green,Mosaic Yellow,Mosaic Blue,Mosaic Magenta,Mosaic Cyan,Mosaic White,Conceal,Contiguous Mosaics,Separated Mosaics,Escape,Black Background,New Background,Hold Mosaics,Release Mosaics", ",")

        currentDrag.selectionBrush = New SolidBrush(Color.FromArgb(64, 255, 255, 255))
        currentDrag.framePen = New Pen(Color.White) With {.DashStyle = DashStyle.Dash}

        subpageList.Dock = DockStyle.Fill
        SplitContainer1.Panel2.Controls.Add(subpageList)
        SplitContainer1.FixedPanel = FixedPanel.Panel2
        SplitContainer1.SplitterDistance = SplitContainer1.Width - 250

        CommandBars.LoadDesignerBars(Path.Combine(My.Application.Info.DirectoryPath, "CommandBars.xml"))
        CommandBars.LoadCommandBars(APP_NAME, "Settings", "commandbarlayout")
        mainStatusBar = CommandBars.StatusBar
        For i As Integer = 1 To 6
            mainStatusBar.AddPane(i)
        Next
        mainStatusBar.Visible = True
        AddHandler mainStatusBar.MouseDownEvent, AddressOf StatusBar_MouseDownEvent

        AllowDrop = True
        SetBounds(GetSetting(APP_NAME, "Settings", "left", Left), GetSetting(APP_NAME, "Settings", "top", Top), GetSetting(APP_NAME, "Settings", "width", Width), GetSetting(APP_NAME, "Settings", "height", Height))
        WindowState = GetSetting(APP_NAME, "Settings", "windowState", WindowState)

        drawScanlinesOnPicturebox()
        PictureBox3.Parent = PictureBox1
        PictureBox3.Location = Point.Empty
        PictureBox3.BackColor = Color.Transparent
        PictureBox3.Visible = showScanlines
        AddHandler PictureBox3.MouseDown, AddressOf Picturebox1_MouseDown
        AddHandler PictureBox3.MouseMove, AddressOf Picturebox1_MouseMove
        AddHandler PictureBox3.MouseUp, AddressOf Picturebox1_MouseUp
        AddHandler PictureBox3.MouseDoubleClick, AddressOf Picturebox1_MouseDoubleClick

        clearScreen()
        clearAndAddEmptyPage()
        cursorY = 1
        calculateCurrentFontSize()
        formLoaded = True
        enableTimers()
        Me.Text = "tt-edit []"

    End Sub

    ''' <summary>
    ''' Modal dialogs and long redraws are bracketed by disableTimers and enableTimers so no cursor
    ''' blink or blink redraw runs in between.
    ''' </summary>
    Private Sub enableTimers()
        cursorBlinkTimer.Start()
        blinkTimer.Start()
    End Sub

    Private Sub disableTimers()
        cursorBlinkTimer.Stop()
        blinkTimer.Stop()
    End Sub

    ''' <summary>
    ''' Replaces the subpage list with a single subpage built from the current rows with default
    ''' header fields (page 100) and a thumbnail; callers clear the rows first when they want a
    ''' blank page.
    ''' </summary>
    Private Sub clearAndAddEmptyPage()

        Dim tempPP As New pageProperties

        subpageList.clear()

        With tempPP
            .CT = "8,T"
            .DE = ""
            .FL = ""
            .PN = "100"
            .PS = "C000"
            .row = ArrayCopyRow()
        End With

        showHeader = True
        ' Thumbnail arguments, by position as in drawPage: no box, blink phase off, hidden
        ' information shown, no control codes, no placeholder substitution.
        subpageList.insertPage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, False, -1)

    End Sub

    ''' <summary>
    ''' Fills all 25 rows with 40 spaces, the fixed width every Mid assignment relies on.
    ''' </summary>
    Private Sub clearScreen()
        Dim i As Integer

        For i = 0 To 24
            row(i) = Space(40)
        Next

    End Sub

    ''' <summary>
    ''' Renders the rows into PictureBox1, refreshes charProps from the bitmap Tag, sizes the
    ''' scanline layer to match, and copies the rows into the selected subpage with a new thumbnail.
    ''' Nearly every edit ends here, which is also how the subpage list stays in step with the
    ''' editor.
    ''' </summary>
    Private Sub drawPage()

        ' This needs to handle invocation from different threads
        If InvokeRequired Then
            ' The blink timer can call this from a worker thread; re-running it through Invoke
            ' keeps all control access on the form's thread, and the worker returns at once.
            Invoke(Sub() drawPage())
            Exit Sub
            ' Nothing further will happen in this thread
        End If

        interpretCodes = (cursorY <> 0)

        If showHeader = False Then
            row(0) = Space(40)
        End If

        Dim bmp As Bitmap = renderer.generateBitmap(row, currentFontSize, charSet, showBox, (blinkStatus > 2), showHiddenInfo, showControlCodes, allowBlack, interpretCodes, interpretDictionary)
        ' Mouse handling, the status bar and drawing all read cell properties from here, so they
        ' reflect the most recent render only.
        charProps = bmp.Tag
        PictureBox1.Image = bmp
        ' PictureBox1 takes the bitmap's exact size; calculateCurrentFontSize centres it
        ' afterwards.
        PictureBox1.Width = bmp.Width
        PictureBox1.Height = bmp.Height

        ' PictureBox3 holds the scanline overlay and is kept the same size as the page.
        PictureBox3.Width = bmp.Width
        PictureBox3.Height = bmp.Height

        ' With at least one subpage, the selected one keeps its header fields but receives a copy
        ' of the rows and a freshly rendered thumbnail.
        If subpageList.count() <> 0 Then

            Dim tempPP = CType(subpageList.getCurrentPagePP(), pageProperties)
            tempPP.row = ArrayCopyRow()
            subpageList.updatePage(renderer.generateBitmap(row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, CInt(subpageList.currentSelectedItems(0)))

        End If

    End Sub

    ''' <summary>
    ''' Runs on the form's thread: toggles the cursor box, refreshes the status bar clock, walks the
    ''' selection frame's dash offset and rebuilds the time placeholders.
    ''' </summary>
    Private Sub cursorBlinkTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cursorBlinkTimer.Tick

        PictureBox2.Visible = Not PictureBox2.Visible
        updateStatusBar()

        If currentDrag.drawDrag Then
            ' The offset climbs by one per tick and restarts after passing 50, which makes the
            ' dashed selection frame appear to move.
            If currentDrag.framePen.DashOffset > 50 Then currentDrag.framePen.DashOffset = 0
            currentDrag.framePen.DashOffset = currentDrag.framePen.DashOffset + 1
        End If

        ' Rebuilt each tick so substituted times stay current; every value is a leading space
        ' followed by DateTime.Now formatted for that key.
        interpretDictionary.Clear()
        interpretDictionary.Add("%tt:tt:tt", " " & String.Format("{0:HH:mm:ss}", DateTime.Now))
        interpretDictionary.Add("%tt:tt", " " & String.Format("{0:HH:mm}", DateTime.Now))
        interpretDictionary.Add("%t:tt:.tt", " " & String.Format("{0:H:mm:ss}", DateTime.Now))
        interpretDictionary.Add("%t:tt", " " & String.Format("{0:H:mm}", DateTime.Now))

        interpretDictionary.Add("%tt.tt.tt", " " & String.Format("{0:HH.mm.ss}", DateTime.Now))
        interpretDictionary.Add("%tt.tt", " " & String.Format("{0:HH.mm}", DateTime.Now))
        interpretDictionary.Add("%t.tt.tt", " " & String.Format("{0:H.mm.ss}", DateTime.Now))
        interpretDictionary.Add("%t.tt", " " & String.Format("{0:H.mm}", DateTime.Now))

        interpretDictionary.Add("%mm/dd", " " & String.Format("{0:MM/dd}", DateTime.Now))
        interpretDictionary.Add("%mm/d", " " & String.Format("{0:MM/d}", DateTime.Now))
        interpretDictionary.Add("%dd/mm", " " & String.Format("{0:dd/MM}", DateTime.Now))
        interpretDictionary.Add("%d/mm", " " & String.Format("{0:d/MM}", DateTime.Now))

    End Sub

    ''' <summary>
    ''' blinkStatus runs 1, 2, 3, 0, 1…; the page is redrawn only at 3, when the blink-phase flag
    ''' turns True, and at 0, when it turns back, so the other ticks cost nothing.
    ''' </summary>
    Sub BlinkTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        blinkStatus = blinkStatus + 1

        If (blinkStatus = 4) Then
            blinkStatus = 0
        End If

        If (blinkStatus = 0 Or blinkStatus = 3) Then
            drawPage()
        End If

    End Sub

    ''' <summary>
    ''' Turns typed characters into cell codes. Printable 32–127 go in unchanged and 166 becomes
    ''' 127. In escape mode '@' to '_' (64–95) give 0–31 and 'a' to 'z' give 1–26, so 'A' and 'a'
    ''' both give 1. Escape itself (27) is left to FormMain_KeyDown.
    ''' </summary>
    Private Sub FormMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        Dim k As Integer = Asc(e.KeyChar)

        If k <> 27 Then

            If escapePressed = True Then

                If (k >= 64 And k <= 95) Then
                    setValueAtCursorLocation(k - 64)
                End If

                If (k >= 97 And k <= 122) Then
                    setValueAtCursorLocation(k - 96)
                End If

                ' Escape mode ends after one key even when that key produced nothing.
                escapePressed = False

            Else

                If k >= 32 And k <= 127 Then
                    setValueAtCursorLocation(k)
                End If

                If k = 166 Then
                    setValueAtCursorLocation(127)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Arrow keys and Tab would otherwise move the focus or the splitter before any KeyDown is
    ''' raised, so they are handed to FormMain_KeyDown here.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Tab
                FormMain_KeyDown(Me, New KeyEventArgs(keyData))
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Moves the cursor or toggles modes for navigation keys; arrow keys only change the counters,
    ''' and updateCursorPosition at the end wraps them.
    ''' </summary>
    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Home AndAlso
            e.Modifiers = Keys.Control Then
            cursorX = 0
            cursorY = 1
            ' Marking the key handled keeps the plain Home branch below from running and resetting
            ' only the column.
            e.Handled = True
        End If

        If e.KeyCode = Keys.End AndAlso
            e.Modifiers = Keys.Control Then
            cursorX = 39
            cursorY = 24
            e.Handled = True
        End If

        If Not (e.Handled) Then

            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.Tab
                    cursorX = cursorX + 5
                    e.Handled = True

                Case System.Windows.Forms.Keys.Back
                    ' Deletes the character left of the cursor: the rest of the row shifts left
                    ' and a space is appended so the row stays 40 long. At column 0 nothing is
                    ' removed and cursorX becomes -1, which updateCursorPosition turns into column
                    ' 39 of the row above.
                    cursorX = cursorX - 1
                    If (cursorX >= 0) Then
                        row(cursorY) = row(cursorY).Remove(cursorX, 1) & " "
                        updateUndoBufferAfterOperation()
                    End If
                    drawPage()
                    e.Handled = True

                Case System.Windows.Forms.Keys.Right
                    cursorX = cursorX + 1
                    e.Handled = True

                Case System.Windows.Forms.Keys.Left
                    cursorX = cursorX - 1
                    e.Handled = True

                Case System.Windows.Forms.Keys.Up
                    cursorY = cursorY - 1
                    e.Handled = True

                Case System.Windows.Forms.Keys.Down
                    cursorY = cursorY + 1
                    e.Handled = True

                Case System.Windows.Forms.Keys.Enter, Keys.Return
                    cursorY = cursorY + 1
                    cursorX = 0
                    e.Handled = True

                Case System.Windows.Forms.Keys.Home
                    cursorX = 0
                    e.Handled = True

                Case System.Windows.Forms.Keys.End
                    cursorX = 39
                    e.Handled = True

                Case System.Windows.Forms.Keys.Insert
                    ' Insert mode changes only how setValueAtCursorLocation writes and how the
                    ' cursor box is drawn.
                    insertPressed = Not insertPressed
                    e.Handled = True

                Case System.Windows.Forms.Keys.Escape
                    ' Escape both toggles control-code entry and disarms any drawing tool.
                    escapePressed = Not escapePressed
                    e.Handled = True
                    If drawType <> "" Then drawType = ""

            End Select

        End If

        updateCursorPosition()

    End Sub

    ''' <summary>
    ''' Selects every cell below the header: columns 0–39, rows 1–24, with the frame starting one
    ''' rowHeight down so row 0 stays unmarked.
    ''' </summary>
    Private Sub doSelectAll()

        currentDrag.drawDrag = True
        currentDrag.snapWidth = PictureBox1.Width / 40
        currentDrag.snapHeight = PictureBox1.Height / 25
        currentDrag.selectedRect = New Rectangle(0, rowHeight, PictureBox1.Width - 1, PictureBox1.Height - rowHeight - 1)
        drawPage()

        textStartSelectionX = 0
        textStartSelectionY = 1
        textEndSelectionX = 39
        textEndSelectionY = 24

    End Sub

    ''' <summary>
    ''' Stores the whole page together with the selection bounds; without a selection nothing
    ''' happens.
    ''' </summary>
    Private Sub doCopy()

        If textStartSelectionX <> -1 Then

            copyRow = ArrayCopyRow()
            copyTextStartSelectionX = textStartSelectionX
            copyTextStartSelectionY = textStartSelectionY
            copytextEndSelectionX = textEndSelectionX
            copytextEndSelectionY = textEndSelectionY

        End If

    End Sub

    ''' <summary>
    ''' Places the copied block with its top-left at the cursor. Targets are 1-based for Mid: column
    ''' cursorX + colCount - copyTextStartSelectionX. Example: copied columns 2–4 and cursor at 38
    ''' give targets 39, 40 and 41; the last lies beyond column 40 and is dropped, as are rows
    ''' beyond 24.
    ''' </summary>
    Private Sub doPaste()

        If copyTextStartSelectionX <> -1 Then

            For rowCount = copyTextStartSelectionY To copytextEndSelectionY
                For colCount = copyTextStartSelectionX + 1 To copytextEndSelectionX + 1
                    If (cursorX + colCount - copyTextStartSelectionX < 41 And cursorY + rowCount - copyTextStartSelectionY < 25) Then
                        Mid(row(cursorY + rowCount - copyTextStartSelectionY), cursorX + colCount - copyTextStartSelectionX, 1) = Mid(copyRow(rowCount), colCount, 1)
                    End If
                Next
            Next

            ' The cursor moves past the pasted width, capped at 40, which updateCursorPosition
            ' wraps to the start of the next row.
            cursorX = cursorX + copytextEndSelectionX - copyTextStartSelectionX + 1
            If cursorX > 40 Then cursorX = 40

            updateCursorPosition()
            drawPage()
            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Changes case in the selection: 0 upper, 1 lower, 2 proper. Cells the last render marked as
    ''' graphics are skipped so mosaic codes keep their pattern.
    ''' </summary>
    Private Sub changeCase(param As Integer)

        If textStartSelectionX <> -1 Then

            ' Change case
            For rowCount As Integer = textStartSelectionY To textEndSelectionY
                For colCount As Integer = textStartSelectionX + 1 To textEndSelectionX + 1
                    If Not charProps(colCount - 1, rowCount).isGraphics Then
                        Select Case param
                            Case 0
                                Mid(row(rowCount), colCount, 1) = UCase(Mid(row(rowCount), colCount, 1))
                            Case 1
                                Mid(row(rowCount), colCount, 1) = LCase(Mid(row(rowCount), colCount, 1))
                            Case 2
                                ' For proper case the whole row is converted and only this
                                ' column's character is taken, so word starts are judged across
                                ' the full row rather than the selection alone.
                                Mid(row(rowCount), colCount, 1) = Mid(StrConv(row(rowCount), VbStrConv.ProperCase), colCount, 1)
                        End Select
                    End If
                Next
            Next

            drawPage()
            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Copies like doCopy, then blanks the selected cells with spaces and clears the selection.
    ''' </summary>
    Private Sub doCut()

        If textStartSelectionX <> -1 Then

            copyRow = ArrayCopyRow()
            copyTextStartSelectionX = textStartSelectionX
            copyTextStartSelectionY = textStartSelectionY
            copytextEndSelectionX = textEndSelectionX
            copytextEndSelectionY = textEndSelectionY

            For rowCount As Integer = copyTextStartSelectionY To copytextEndSelectionY
                For colCount As Integer = copyTextStartSelectionX + 1 To copytextEndSelectionX + 1
                    Mid(row(rowCount), colCount, 1) = " "
                Next
            Next

            clearSelection()
            drawPage()
            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Called after every edit: records a page snapshot unless undo or redo is running, and
    ''' refreshes the undo and redo flags. The first change after a load or save also marks the page
    ''' dirty, adds * to the title and enables Save.
    ''' </summary>
    Private Sub updateUndoBufferAfterOperation()

        If noAdd = False Then
            urc.AddItem(ArrayCopyRow())
            undoEnabled = urc.CanUndo
            redoEnabled = urc.CanRedo
        End If

        If m_DataDirty = False Then
            Me.Text = "tt-edit*[" & FileTitle(m_FileName) & "]"
            m_DataDirty = True
            saveEnabled = True
            saveAsEnabled = True
        End If

    End Sub

    ''' <summary>
    ''' Normalises the cursor after any move and positions the cursor box PictureBox2 over its cell.
    ''' Column -1 goes to 39 of the row above and 40 or beyond (Tab moves 5) to column 0 of the row
    ''' below, while row -1 becomes 24 and row 25 becomes 1.
    ''' </summary>
    Private Sub updateCursorPosition()

        ' Any cursor movement disarms the drawing tool.
        drawType = ""

        If cursorX = -1 Then
            cursorY = cursorY - 1
            cursorX = 39
        End If

        If cursorX >= 40 Then
            cursorY = cursorY + 1
            cursorX = 0
        End If

        If cursorY = -1 Then cursorY = 24
        If cursorY = 25 Then cursorY = 1

        ' The blink timer is restarted so the next toggle is a full interval away and the cursor
        ' shows solid right after a move.
        cursorBlinkTimer.Stop()

        PictureBox2.Visible = False
        PictureBox1.Refresh()

        PictureBox2.Left = PictureBox1.Left + cursorX * columnWidth
        PictureBox2.Width = columnWidth

        If insertPressed = True Then
            ' Insert mode shows only the bottom third of the cell. Example: rowHeight 30 puts the
            ' box 20 pixels into the cell and 10 high; overwrite mode covers the whole cell.
            PictureBox2.Top = PictureBox1.Top + cursorY * rowHeight + rowHeight - rowHeight / 3
            PictureBox2.Height = rowHeight / 3
        Else
            PictureBox2.Top = PictureBox1.Top + cursorY * rowHeight
            PictureBox2.Height = rowHeight
        End If

        ' The box takes the cell's foreground colour at half opacity.
        PictureBox2.BackColor = System.Drawing.Color.FromArgb(128, charProps(cursorX, cursorY).foregroundColor)

        PictureBox2.Visible = True
        PictureBox2.Refresh()

        cursorBlinkTimer.Start()

        updateStatusBar()

    End Sub

    ''' <summary>
    ''' Common write path for typed keys and the control-code commands. With a selection the code
    ''' fills every selected cell and the selection is cleared; otherwise it is written at the
    ''' cursor, which advances one column. Insert mode first shifts the cursor row right by one and
    ''' trims it back to 40.
    ''' </summary>
    Private Sub setValueAtCursorLocation(ByVal asciiValue As Integer)

        If asciiValue < 32 Then
            ' Remembered so Shift-click and Shift-drag can stamp the same control code again.
            keepLastControlCode = asciiValue
        End If

        If insertPressed = True Then
            row(cursorY) = row(cursorY).Insert(cursorX, " ")
            row(cursorY) = Microsoft.VisualBasic.Left(row(cursorY), 40)
        End If

        If textStartSelectionX >= 0 Then

            For rowNum As Integer = textStartSelectionY To textEndSelectionY
                For colNum As Integer = textStartSelectionX + 1 To textEndSelectionX + 1
                    Mid(row(rowNum), colNum, 1) = Chr(asciiValue)
                Next
            Next
            clearSelection()

        Else

            Mid(row(cursorY), cursorX + 1, 1) = Chr(asciiValue)
            cursorX = cursorX + 1

        End If

        ' Rendering first means charProps is current when updateCursorPosition colours the cursor
        ' box from it.
        drawPage()
        updateCursorPosition()
        updateUndoBufferAfterOperation()

    End Sub

    ''' <summary>
    ''' Fills the status panes: 1 date, 2 time, 3 insert or overwrite, 4 escape mode, 5 cursor cell
    ''' and the code under it plus any selection, 6 the selected subpage as a 1-based "(n/m)".
    ''' </summary>
    Private Sub updateStatusBar()

        CommandBars.StatusBar.FindPane(1).Text = FormatDateTime(Now, DateFormat.ShortDate)

        CommandBars.StatusBar.FindPane(2).Text = FormatDateTime(Now, DateFormat.LongTime)

        If insertPressed = True Then
            CommandBars.StatusBar.FindPane(3).Text = "Insert"
        Else
            CommandBars.StatusBar.FindPane(3).Text = "Overwrite"
        End If

        If escapePressed = True Then
            CommandBars.StatusBar.FindPane(4).Text = "ESC ON"
        Else
            CommandBars.StatusBar.FindPane(4).Text = "ESC OFF"
        End If

        ' Codes above 31 are shown as numbers; control codes are shown by name from teletextCode.
        If charProps(cursorX, cursorY).teletextCode > 31 Then
            CommandBars.StatusBar.FindPane(5).Text = cursorX & "," & cursorY & " " & charProps(cursorX, cursorY).teletextCode
        Else
            CommandBars.StatusBar.FindPane(5).Text = cursorX & "," & cursorY & " " & teletextCode(charProps(cursorX, cursorY).teletextCode)
        End If
        If textStartSelectionX <> -1 Then CommandBars.StatusBar.FindPane(5).Text = CommandBars.StatusBar.FindPane(5).Text & " (" & textStartSelectionX & "," & textStartSelectionY & ")-(" & textEndSelectionX & "," & textEndSelectionY & ")"

        If subpageList.count() > 0 Then
            CommandBars.StatusBar.FindPane(6).Text = "(" & CInt(subpageList.currentSelectedItems(0)) + 1 & "/" & subpageList.count() & ")"
        Else
            CommandBars.StatusBar.FindPane(6).Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Dropped text goes to importEditTF as a link or hash; among dropped files the first ending in
    ''' .tti or .ttix is loaded and the rest ignored. Each path asks DataSafe first so unsaved work
    ''' can be kept.
    ''' </summary>
    Private Sub FormMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        Dim droppedText As String = CStr(e.Data.GetData(DataFormats.Text))

        If (droppedText <> "") Then
            If DataSafe() Then
                importEditTF(droppedText)
            End If
        End If

        Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

        If IsArray(files) Then
            For Each f As String In files
                ' The extension comparison is case-sensitive.
                If ((Strings.Right(f, 4) = ".tti") Or (Strings.Right(f, 5) = ".ttix")) Then
                    If Not DataSafe() Then
                        Exit Sub
                    Else
                        loadData(f)
                        Exit Sub
                    End If
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Takes either a full link containing the online editor's hash marker or a bare "charset:data"
    ''' string; other text containing http is refused. The first field picks charSet and whether
    ''' black is allowed, the second is decoded into the rows.
    ''' </summary>
    Friend Sub importEditTF(ByVal input As String)

        Dim p As Integer = input.IndexOf("edit.tf/#")

        If ((p = -1) And (input.IndexOf("http") <> -1)) Then
            MessageBox.Show("Can only import from edit.tf", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If p <> -1 Then
            ' Skips the marker so the input starts at the charset field.
            input = input.Substring(p + 9)
        End If

        Dim parts() As String = input.Split(":")

        If parts.Length < 2 Then
            MessageBox.Show("Can only import from edit.tf", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If (parts(0) = "0") Or (parts(0) = "8") Then charSet = 0
        If (parts(0) = "1") Or (parts(0) = "9") Then charSet = 1
        If (parts(0) = "2") Or (parts(0) = "10") Then charSet = 2
        If (parts(0) = "3") Or (parts(0) = "11") Then charSet = 3
        If (parts(0) = "4") Or (parts(0) = "12") Then charSet = 4
        If (parts(0) = "5") Or (parts(0) = "13") Then charSet = 5
        If (parts(0) = "6") Or (parts(0) = "14") Then charSet = 3
        If (parts(0) = "7") Or (parts(0) = "15") Then charSet = 3

        If Val(parts(0)) < 8 Then
            allowBlack = False
        Else
            allowBlack = True
        End If

        decodeEditTF(parts(1))

        ' Marks the page dirty and records an undo snapshot of the imported rows.
        updateUndoBufferAfterOperation()

    End Sub

    ''' <summary>
    ''' Accepts dragged files and text with a copy effect; anything else leaves the effect at none,
    ''' so the drop is refused.
    ''' </summary>
    Private Sub FormMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If

        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If

    End Sub

    ''' <summary>
    ''' Picks the largest renderer font size from index 10 upward whose 40×25 page fits inside the
    ''' left panel, then centres the canvas. The loop leaves at the first size that overflows, so i
    ''' - 1 is the last that fitted; if every size fits, it ends one past UBound and i - 1 is the
    ''' last index, and if index 10 already overflows, index 9 is used.
    ''' </summary>
    Private Sub calculateCurrentFontSize()

        Dim i As Integer

        For i = 10 To UBound(renderer.fontSizes)
            If (renderer.fontSizes(i).Width * 40 > SplitContainer1.Panel1.Width) Or
                (renderer.fontSizes(i).Height * 25 > SplitContainer1.Panel1.Height) Then
                Exit For
            End If
        Next i
        i = i - 1

        rowHeight = renderer.fontSizes(i).Height
        columnWidth = renderer.fontSizes(i).Width

        currentFontSize = i

        ' drawPage resizes PictureBox1 to the new bitmap, which the centring below depends on.
        drawPage()

        PictureBox1.Left = Fix(SplitContainer1.Panel1.Width / 2 - PictureBox1.Width / 2)
        PictureBox1.Top = Fix(SplitContainer1.Panel1.Height / 2 - PictureBox1.Height / 2)

        updateCursorPosition()

    End Sub

    ''' <summary>
    ''' A new cell size makes the pixel rectangle of any selection meaningless, so it is cleared
    ''' after resizing.
    ''' </summary>
    Private Sub SplitContainer1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        If formLoaded Then
            calculateCurrentFontSize()
            clearSelection()
            PictureBox1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Same recalculation when the container itself changes size.
    ''' </summary>
    Private Sub SplitContainer1_SplitterResized(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer1.Resize
        If formLoaded Then
            calculateCurrentFontSize()
            clearSelection()
            PictureBox1.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Fits the split container into the client area left free by the command bars.
    ''' </summary>
    Private Sub CommandBars_ResizeEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandBars.ResizeEvent

        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer

        CommandBars.GetClientRect(Left, Top, Right, Bottom)

        SplitContainer1.SetBounds(Left, Top, Right - Left, Bottom - Top)

    End Sub

    ''' <summary>
    ''' Packs the page into the online editor's URL hash and opens it: the charset number (plus 8
    ''' when black is allowed) in hex, a colon, then 7 bits per cell for all 25×40 cells, most
    ''' significant first, regrouped into 6-bit values and mapped through a 64-character alphabet.
    ''' 1000 cells × 7 bits = 7000 bits, giving 1167 characters with the last one zero-padded.
    ''' </summary>
    Private Sub encodeEditTF()

        Dim s As String = ""
        Dim charsetNumber As Integer

        If charSet = 0 Then charsetNumber = 0
        If charSet = 1 Then charsetNumber = 1
        If charSet = 2 Then charsetNumber = 2
        If charSet = 3 Then charsetNumber = 3
        If charSet = 4 Then charsetNumber = 4
        ' Charsets 5 and 6 are written as 0.
        If charSet = 5 Then charsetNumber = 0
        If charSet = 6 Then charsetNumber = 0

        If allowBlack = True Then
            charsetNumber += 8
        End If

        s += Hex(charsetNumber)

        s += ":"

        Dim c = New Integer(2000) {}

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim z As Integer
        Dim charPos As Integer, codeToCharpos As Integer

        For i = 0 To 24
            For j = 0 To 39
                For k = 0 To 6
                    ' Bit k of cell (i, j) is global bit charPos; it lands in output value z =
                    ' charPos \ 6 at position 5 - (charPos Mod 6). Example: row 0, column 1, k = 0
                    ' gives charPos 7, so z = 1 and the bit becomes bit 4 of c(1).
                    charPos = 7 * (i * 40 + j) + k
                    codeToCharpos = charPos Mod 6
                    z = Fix((charPos - codeToCharpos) / 6)
                    ' k = 0 takes bit 6 of the character code, so only the low seven bits are
                    ' encoded.
                    Dim p = Asc(row(i).Substring(j, 1)) And (1 << (6 - k))
                    If p > 0 Then p = 1
                    c(z) = c(z) Or (p << (5 - codeToCharpos))
                Next
            Next
        Next

        ' 1167 values cover the 7000 bits of 25 rows.
        For i = 0 To 1166

            s += "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_".Substring(c(i), 1)

        Next

        ' Shell execution opens the link in the default browser; Mono on Linux cannot, so there
        ' xdg-open is handed the link.
        Try
            System.Diagnostics.Process.Start("http://edit.tf/#" & s)
        Catch ex As System.ComponentModel.Win32Exception
            System.Diagnostics.Process.Start("xdg-open", "http://edit.tf/#" & s)
        End Try

    End Sub

    ''' <summary>
    ''' Decodes the rows from either hash format, chosen by length, then redraws. 1920 characters is
    ''' 24 rows × 40 cells × 2 hex digits; 1120 or 1167 characters is the packed 6-bit form for 24
    ''' or 25 rows (24 × 40 × 7 / 6 = 1120). Any other length leaves the rows unchanged.
    ''' </summary>
    Private Sub decodeEditTF(ByVal hashstring As String)

        Dim hexDigits As String = "0123456789abcdef"
        Dim q = 0
        Dim n = 0
        Dim i As Integer
        Dim a As Integer
        Dim b As Integer

        If hashstring.Length = 1920 Then

            For i = 0 To 23
                ' Each cell is two hex digits at offset 2 × (row × 40 + column); pairs containing
                ' a character outside 0–9 and a–f are skipped.
                For q = 39 To 0 Step -1
                    n = 2 * (i * 40 + q)
                    If (n + 1) < hashstring.Length Then
                        a = hexDigits.IndexOf(hashstring.Substring(n, 1))
                        b = hexDigits.IndexOf(hashstring.Substring(n + 1, 1))
                        If a > -1 And b > -1 Then
                            ' Mod 128 drops the top bit, so "c1" (193) becomes 65.
                            Dim t = (a * 16 + b) Mod 128
                            Mid(row(i), q + 1, 1) = Chr(t)
                        End If
                    End If
                Next
            Next
        End If

        If hashstring.Length = 1120 Or hashstring.Length = 1167 Then

            Dim cellCode = 0
            Dim base64Digits As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_"
            Dim digitIndex As Integer
            Dim digitValue As Integer
            Dim cellBit As Integer
            Dim currentBit As Integer

            ' Walks the string as a stream of 6-bit groups, accumulating 7 bits per cell; when the
            ' bit index modulo 7 reaches 6 the cell is complete and is written.
            For digitIndex = 0 To hashstring.Length - 1
                digitValue = base64Digits.IndexOf(hashstring.Substring(digitIndex, 1))
                For currentBit = 0 To 5
                    ' Example: the second character's first bit is global bit 6, which completes
                    ' cell 0 (row 0, column 0); cell 1 completes at global bit 13, the third
                    ' character's second bit.
                    cellBit = (6 * digitIndex + currentBit) Mod 7
                    Dim bit As Integer = digitValue And (1 << (5 - currentBit))
                    If bit > 0 Then bit = 1
                    cellCode = cellCode Or (bit << (6 - cellBit))
                    If cellBit = 6 Then
                        ' Cell index from the bit position, then column = index Mod 40 and row =
                        ' index \ 40.
                        Dim x As Integer = (6 * digitIndex + currentBit - cellBit) / 7
                        Dim y As Integer = x Mod 40
                        x = (x - y) / 40
                        Mid(row(x), y + 1, 1) = Chr(cellCode)
                        cellCode = 0
                    End If
                Next
            Next
        End If

        drawPage()

    End Sub

    ''' <summary>
    ''' Maps a sixel pattern 0–63 to a mosaic character: 0–31 become 32–63 and 32–63 become 96–127,
    ''' skipping 64–95. Example: all six sixels (63) give 127. Other values are returned unchanged.
    ''' </summary>
    Private Function valueToMosaic(ByVal i As Integer) As Integer

        Select Case i
            Case 0 To 31
                i = i + 32
            Case 32 To 63
                i = i + 64
        End Select

        Return i

    End Function

    ''' <summary>
    ''' Ctrl sets and Alt clears the sixel under the pointer in a mosaic cell; cells that are not
    ''' mosaic are left alone. The sixel is chosen by column half and row third and numbered 0–5
    ''' left to right, top to bottom, the same numbering drawPixelBitmap reads.
    ''' </summary>
    Private Sub changePixel(e As MouseEventArgs)

        Dim x As Integer = CInt(Fix(e.X / columnWidth))
        Dim y As Integer = CInt(Fix(e.Y / rowHeight))

        If charProps(x, y).mosaic > -1 Then

            Dim mosaic As Integer = charProps(x, y).mosaic

            Dim xMod As Integer = e.X - x * columnWidth
            Dim yMod As Integer = e.Y - y * rowHeight

            ' Example: with 20×30 cells, a point 15 pixels right and 12 down within the cell lies
            ' in the right half of the middle third, giving sixel 3.
            Dim pixelNumber As Integer = 3

            If yMod < rowHeight / 3 Then
                If xMod < columnWidth / 2 Then pixelNumber = 0
                If xMod >= columnWidth / 2 Then pixelNumber = 1
            End If
            If yMod >= rowHeight / 3 And yMod < 2 * (rowHeight / 3) Then
                If xMod < columnWidth / 2 Then pixelNumber = 2
                If xMod >= columnWidth / 2 Then pixelNumber = 3
            End If
            If yMod >= 2 * (rowHeight / 3) Then
                If xMod < columnWidth / 2 Then pixelNumber = 4
                If xMod >= columnWidth / 2 Then pixelNumber = 5
            End If

            If (Control.ModifierKeys = Keys.Control) Then mosaic = mosaic Or (1 << pixelNumber)
            If (Control.ModifierKeys = Keys.Alt) Then mosaic = mosaic And Not CInt(2 ^ pixelNumber)

            Mid(row(y), x + 1, 1) = Chr(valueToMosaic(mosaic))

            ' Lets pending window messages run, so a long Ctrl or Alt drag keeps the window
            ' responsive between cell updates.
            Application.DoEvents()

            drawPage()
            ' Every changed sixel records its own undo snapshot.
            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Left-button gestures by modifier, in this order: Ctrl or Alt edits one sixel, Shift stamps
    ''' the last control code, and a plain click either starts a selection drag or applies a click
    ''' tool at once. The right button opens the canvas popup menu.
    ''' </summary>
    Private Sub Picturebox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown

        Dim snapX As Integer
        Dim snapY As Integer

        'Are we changing the pixel depending on what keys we are pressing?
        If e.Button = MouseButtons.Left And ((Control.ModifierKeys = Keys.Control) Or (Control.ModifierKeys = Keys.Alt)) Then

            ' This might be a doubleclick event being replaced by 2 single click events
            ' In any case, the PictureBox always gets a mousedown and a mouseup event
            ' when double clicking a mouse (even if it double clicks very fast)

            changePixel(e)

            Exit Sub

        End If

        'Are we replacing the current character under the cursor with a
        'control code?
        If e.Button = MouseButtons.Left And Control.ModifierKeys = Keys.Shift Then

            ' Cell from the canvas divided into 40 columns and 25 rows, clamped to columns 0–39
            ' and rows 0–24.
            snapX = CInt(Fix(e.Location.X / CSng(PictureBox1.Width / 40)))
            snapY = CInt(Fix(e.Location.Y / CSng(PictureBox1.Height / 25)))

            snapY = Math.Max(0, snapY)
            snapY = Math.Min(24, snapY)
            snapX = Math.Max(0, snapX)
            snapX = Math.Min(39, snapX)

            Mid(row(snapY), snapX + 1, 1) = Chr(keepLastControlCode)

            ' Timers stay off during this redraw so a blink redraw cannot run in the middle of it.
            disableTimers()
            drawPage()
            enableTimers()
            updateUndoBufferAfterOperation()

            Exit Sub
        End If

        If e.Button = MouseButtons.Left Then

            'Mode not selected
            If drawType = "" Then 'What are we trying to do?
                ' Without a tool, drags snap to whole cells.
                currentDrag.snapWidth = PictureBox1.Width / 40
                currentDrag.snapHeight = PictureBox1.Height / 25
            Else
                ' A zero-size cursor box keeps it out of the way while a tool is in use.
                PictureBox2.Width = 0
                PictureBox2.Height = 0

                'If text insert mode, then change document at once
                If drawType = "text" Or drawType = "fill" Or drawType = "fillmore" Then

                    ' Text and fill act on the click alone: the raw pointer position goes into
                    ' selectedRect, which draw divides by the pixel snap to find the 80×72 point.
                    currentDrag.selectedRect.X = e.Location.X
                    currentDrag.selectedRect.Y = e.Location.Y
                    draw()
                    ' The text tool disarms itself in draw2, so MouseUp will not record it.
                    If drawType = "" Then updateUndoBufferAfterOperation()

                    If drawType = "text" Then
                        updateCursorPosition()
                    End If

                End If

            End If

            currentDrag.drawDrag = False
            currentDrag.mouseDownLocation = e.Location
            ' The drag origin is rounded down to the active snap grid, and MouseMove measures the
            ' rectangle from it. Example: snap 10 and a click at x = 47 give 40.
            currentDrag.mouseDownPos.X = CInt(Fix(e.Location.X / currentDrag.snapWidth) * currentDrag.snapWidth)
            currentDrag.mouseDownPos.Y = CInt(Fix(e.Location.Y / currentDrag.snapHeight) * currentDrag.snapHeight)
            currentDrag.selectedRect.X = currentDrag.mouseDownPos.X
            currentDrag.selectedRect.Y = currentDrag.mouseDownPos.Y

            drawPage()

        End If

        ' The right button opens the canvas menu regardless of any left-button handling above.
        If (e.Button = MouseButtons.Right) Then
            showPopupMenu(ID_CONTEXTMENUDRAW)
        End If

    End Sub

    ''' <summary>
    ''' Arms a drawing tool: the snap switches to mosaic pixels (canvas width/80, height/75), the
    ''' cursor box shrinks to one pixel, and the rows, cell properties and an 80×72 pixel picture
    ''' are saved as the baseline that draw restores before each preview.
    ''' </summary>
    Private Sub setupBeforeDrawing()

        currentDrag.snapWidth = PictureBox1.Width / 80
        currentDrag.snapHeight = PictureBox1.Height / 75

        PictureBox2.Width = currentDrag.snapWidth
        PictureBox2.Height = currentDrag.snapHeight

        rowBeforeDraw = ArrayCopyRow()
        ' characterProperties is a structure, so Array.Copy stores independent values.
        Array.Copy(charProps, charpropsBeforeDraw, charProps.Length)

        rowBeforeDrawBMP = New Bitmap(80, 72)
        drawPixelBitmap(rowBeforeDrawBMP)

    End Sub

    ''' <summary>
    ''' Paints the mosaic cells of charProps into bmp as white pixels on black: cell (x, y) covers
    ''' columns 2x and 2x+1 and rows 3y to 3y+2, with sixel bit n at column n Mod 2 and row n \ 2.
    ''' Cells that are not mosaic stay black.
    ''' </summary>
    Private Sub drawPixelBitmap(bmp As Bitmap)

        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(colorBlack)

        For y = 0 To 23
            For x = 0 To 39
                If charProps(x, y).mosaic > -1 Then
                    If (isBitSet(charProps(x, y).mosaic, 0)) Then bmp.SetPixel(x * 2 + 0, y * 3 + 0, colorWhite)
                    If (isBitSet(charProps(x, y).mosaic, 1)) Then bmp.SetPixel(x * 2 + 1, y * 3 + 0, colorWhite)
                    If (isBitSet(charProps(x, y).mosaic, 2)) Then bmp.SetPixel(x * 2 + 0, y * 3 + 1, colorWhite)
                    If (isBitSet(charProps(x, y).mosaic, 3)) Then bmp.SetPixel(x * 2 + 1, y * 3 + 1, colorWhite)
                    If (isBitSet(charProps(x, y).mosaic, 4)) Then bmp.SetPixel(x * 2 + 0, y * 3 + 2, colorWhite)
                    If (isBitSet(charProps(x, y).mosaic, 5)) Then bmp.SetPixel(x * 2 + 1, y * 3 + 2, colorWhite)
                End If
            Next
        Next

        g.Dispose()

    End Sub

    ''' <summary>
    ''' Left drags by modifier: Shift keeps stamping the last control code, Ctrl or Alt keeps
    ''' editing sixels, otherwise the snapped rectangle grows from the mouse-down point and an armed
    ''' tool redraws its shape. With a tool armed and no left button held, the cursor box follows
    ''' the pointer on the pixel grid in green.
    ''' </summary>
    Private Sub Picturebox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        ' Skips moves that report the mouse-down position itself.
        If (Not (e.Location = currentDrag.mouseDownLocation)) Then

            If e.Button = MouseButtons.Left Then

                Dim canvasPoint As Point
                Dim snapX As Integer
                Dim snapY As Integer

                If Control.ModifierKeys = Keys.Shift Then

                    ' The live pointer position is used rather than e.Location.
                    canvasPoint = PictureBox1.PointToClient(Control.MousePosition)

                    snapX = CInt(Fix(canvasPoint.X / CSng(PictureBox1.Width / 40)))
                    snapY = CInt(Fix(canvasPoint.Y / CSng(PictureBox1.Height / 25)))

                    snapY = Math.Max(0, snapY)
                    snapY = Math.Min(24, snapY)
                    snapX = Math.Max(0, snapX)
                    snapX = Math.Min(39, snapX)

                    Mid(row(snapY), snapX + 1, 1) = Chr(keepLastControlCode)

                    disableTimers()
                    drawPage()
                    enableTimers()
                    updateUndoBufferAfterOperation()

                    Exit Sub
                End If

                If (Control.ModifierKeys = Keys.Control) Or (Control.ModifierKeys = Keys.Alt) Then

                    changePixel(e)

                    Exit Sub
                End If

                ' Pixel tools draw strokes rather than showing a selection frame.
                If (drawType <> "pixel") And (drawType <> "pixelmore") Then currentDrag.drawDrag = True

                canvasPoint = PictureBox1.PointToClient(Control.MousePosition)

                canvasPoint.X = CInt(Fix(canvasPoint.X / currentDrag.snapWidth) * currentDrag.snapWidth)
                canvasPoint.Y = CInt(Fix(canvasPoint.Y / currentDrag.snapHeight) * currentDrag.snapHeight)

                Dim w As Integer
                Dim h As Integer
                Dim x As Integer
                Dim y As Integer

                ' The width and height include one snap unit, so a drag within one cell still
                ' covers that cell. Example: snap 10, origin 40 and pointer 60 give x = 40 and w =
                ' 30, which is cells 4 to 6.
                w = Math.Abs(canvasPoint.X - currentDrag.mouseDownPos.X) + CInt(currentDrag.snapWidth)
                h = Math.Abs(canvasPoint.Y - currentDrag.mouseDownPos.Y) + CInt(currentDrag.snapHeight)

                x = Math.Min(currentDrag.mouseDownPos.X, canvasPoint.X)
                y = Math.Min(currentDrag.mouseDownPos.Y, canvasPoint.Y)

                If (x < currentDrag.mouseDownPos.X) And (y < currentDrag.mouseDownPos.Y) Then
                    currentDrag.reverseType = 1
                ElseIf (x >= currentDrag.mouseDownPos.X) And (y < currentDrag.mouseDownPos.Y) Then
                    currentDrag.reverseType = 2
                ElseIf (x < currentDrag.mouseDownPos.X) And (y >= currentDrag.mouseDownPos.Y) Then
                    currentDrag.reverseType = 3
                ElseIf (x >= currentDrag.mouseDownPos.X) And (y >= currentDrag.mouseDownPos.Y) Then
                    currentDrag.reverseType = 4
                End If

                If drawType = "" Then
                    ' Without a tool the rectangle becomes the text selection; the end is the last
                    ' cell inside it, so the example above selects columns 4 to 6.
                    textStartSelectionX = CInt(Fix(x / currentDrag.snapWidth))
                    textStartSelectionY = CInt(Fix(y / currentDrag.snapHeight))
                    textEndSelectionX = CInt(Fix((x + w) / currentDrag.snapWidth) - 1)
                    textEndSelectionY = CInt(Fix((y + h) / currentDrag.snapHeight) - 1)
                End If

                ' Parts beyond the canvas are cut off and the selection edge is pinned to the
                ' first or last cell.
                If (x < 0) Then
                    w = w + x
                    x = 0
                    If drawType = "" Then
                        textStartSelectionX = 0
                    End If
                End If

                If (y < 0) Then
                    h = h + y
                    y = 0
                    If drawType = "" Then
                        textStartSelectionY = 0
                    End If
                End If

                If (x + w > PictureBox1.Width - 1) Then
                    w = PictureBox1.Width - x - 1
                    If drawType = "" Then
                        textEndSelectionX = 39
                    End If
                End If

                If (y + h > PictureBox1.Height - 1) Then
                    h = PictureBox1.Height - y - 1
                    If drawType = "" Then
                        textEndSelectionY = 24
                    End If
                End If

                currentDrag.selectedRect = New Rectangle(x, y, w, h)
                PictureBox1.Invalidate()
                ' A tool rebuilds its shape from the saved baseline on every move, so the preview
                ' follows the pointer.
                If drawType <> "" Then draw()
                drawPage()

            End If

            If drawType <> "" And (e.Button <> MouseButtons.Left) Then

                ' Positions use the pixel snap set by setupBeforeDrawing.
                PictureBox2.Left = PictureBox1.Left + CInt(Fix(e.Location.X / currentDrag.snapWidth) * currentDrag.snapWidth)
                PictureBox2.Top = PictureBox1.Top + CInt(Fix(e.Location.Y / currentDrag.snapHeight) * currentDrag.snapHeight)
                PictureBox2.BackColor = System.Drawing.Color.GreenYellow

            End If

        End If

    End Sub

    ''' <summary>
    ''' Finishes a gesture. Modifier gestures were already applied in MouseDown and MouseMove. A
    ''' tool stroke may be repeated across subpages, then becomes the new baseline and records undo;
    ''' a plain click moves the cursor to the clicked cell, and a drag leaves the selection frame
    ''' showing.
    ''' </summary>
    Private Sub Picturebox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp

        If e.Button = MouseButtons.Left And ((Control.ModifierKeys = Keys.Control) Or (Control.ModifierKeys = Keys.Alt)) Then
            Exit Sub
        End If

        If (e.Button = MouseButtons.Left And Control.ModifierKeys = Keys.Shift) Then
            Exit Sub
        End If

        If (e.Button = MouseButtons.Left) Then


            If drawType <> "" Then

                ' The stroke is repeated on the other subpages only for an animated line setting
                ' with a nonzero thickness.
                If lineDialogReturns.drawThickness <> 0 And lineDialogReturns.drawAnimated = True Then
                    drawAnimation()
                End If

                ' The finished stroke becomes the baseline, so the next stroke adds to it rather
                ' than replacing it.
                rowBeforeDraw = ArrayCopyRow()
                Array.Copy(charProps, charpropsBeforeDraw, charProps.Length)

                rowBeforeDrawBMP = New Bitmap(80, 72)
                drawPixelBitmap(rowBeforeDrawBMP)

                currentDrag.drawDrag = False
                PictureBox1.Invalidate()
                drawPage()
                updateUndoBufferAfterOperation()

                PictureBox2.Width = CInt(currentDrag.snapWidth)
                PictureBox2.Height = CInt(currentDrag.snapHeight)

                Exit Sub
            End If

            ' drawDrag is still False when the mouse did not move with the button down, so this
            ' was a click.
            If currentDrag.drawDrag = False Then
                clearSelection()
                cursorX = CInt(Fix(e.X / columnWidth))
                cursorY = CInt(Fix(e.Y / rowHeight))
                updateCursorPosition()
            End If

            currentDrag.drawDrag = True
            drawPage()
            PictureBox1.Invalidate()

        End If

        updateCursorPosition()

    End Sub

    ''' <summary>
    ''' Draws the optional cell grid and, while drawDrag is set, the selection fill and its dashed
    ''' frame, whose offset the cursor timer advances.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        If showGrid = True Then
            Dim x As Integer
            Dim y As Integer

            Dim h = PictureBox1.Width
            ' One line per cell boundary; the loops include the far edge.
            For x = 0 To h Step columnWidth
                e.Graphics.DrawLine(gridPen, x, 0, x, PictureBox1.Height)
            Next

            Dim v = PictureBox1.Height
            For y = 0 To v Step rowHeight
                e.Graphics.DrawLine(gridPen, 0, y, PictureBox1.Width, y)
            Next

        End If

        If (currentDrag.drawDrag) Then
            e.Graphics.FillRectangle(currentDrag.selectionBrush, currentDrag.selectedRect)
            e.Graphics.DrawRectangle(currentDrag.framePen, currentDrag.selectedRect)
        End If

    End Sub

    ''' <summary>
    ''' Moves the history back one step and makes the item it now points at the page rows; the undo
    ''' and redo flags follow urc.
    ''' </summary>
    Private Sub doUndo()

        noAdd = True

        urc.Undo()
        row = urc.CurrentItem
        undoEnabled = urc.CanUndo
        redoEnabled = urc.CanRedo
        noAdd = False
        drawPage()

    End Sub

    ''' <summary>
    ''' The same as doUndo, in the other direction.
    ''' </summary>
    Private Sub doRedo()

        noAdd = True

        urc.Redo()
        row = urc.CurrentItem
        undoEnabled = urc.CanUndo
        redoEnabled = urc.CanRedo
        noAdd = False
        drawPage()

    End Sub

    ''' <summary>
    ''' Returns True when the page may be discarded: nothing changed, the user chose No, or a
    ''' Yes-save left the page clean. Cancel returns False, and callers then abort their action.
    ''' </summary>
    Private Function DataSafe() As Boolean

        If m_DataDirty = False Then
            Return True
        Else
            Select Case MessageBox.Show("The data has been modified. Do you want to save the changes?", "Save Changes?", MessageBoxButtons.YesNoCancel)
                Case Windows.Forms.DialogResult.Yes
                    ' Save the data and return true; a page never saved asks for a name as Save
                    ' does.
                    If m_FileName Is Nothing Then SaveDataAs() Else SaveData(m_FileName)

                    ' If the name was cancelled or the save did not succeed, m_DataDirty is still
                    ' True and the caller is stopped.
                    Return Not m_DataDirty
                Case Windows.Forms.DialogResult.No
                    ' Discard the data and return true.
                    Return True
                Case Windows.Forms.DialogResult.Cancel
                    ' Don't discard the data and return false.
                    Return False
            End Select
        End If
        Return False

    End Function

    ''' <summary>
    ''' Writes every subpage as one TTI block: PN with the subpage number appended as two digits,
    ''' FL, CT, DE, a fixed DS, PS, SC with the subpage number as four digits, then an OL line for
    ''' each row that is not all spaces. Example: page 100, first subpage gives "PN,10001" and
    ''' "SC,0001".
    ''' </summary>
    Private Sub SaveData(ByVal file_name As String)

        Dim outstr As String = ""
        Dim i As Integer
        Dim subpageNumber As Integer = 0

        For lCount As Integer = 0 To subpageList.count() - 1

            Dim tempPP = CType(subpageList.getPagePP(lCount), pageProperties)
            subpageNumber = subpageNumber + 1

            outstr = outstr & "PN," & tempPP.PN & subpageNumber.ToString().PadLeft(2, "0"c) & vbNewLine
            outstr = outstr & "FL," & tempPP.FL & vbNewLine
            outstr = outstr & "CT," & tempPP.CT & vbNewLine
            outstr = outstr & "DE," & tempPP.DE & vbNewLine
            outstr += "DS,inserter" & vbNewLine
            outstr = outstr & "PS," & tempPP.PS & vbNewLine
            outstr = outstr & "SC," & subpageNumber.ToString().PadLeft(4, "0"c) & vbNewLine

            ' Rows that are all spaces are not written; loadData fills missing rows with spaces.
            For i = 0 To 24
                Dim t As String = tempPP.row(i)
                If t <> Space(40) Then
                    Dim j As Integer
                    For j = 0 To 31
                        ' Each control code 0–31 is written as an escape followed by the code plus
                        ' 64, so code 7 becomes escape "G". The marker is Chr(255) during the loop
                        ' and becomes Chr(27) only afterwards, because inserting Chr(27) directly
                        ' would let the j = 27 pass expand escapes added for lower codes.
                        t = t.Replace(Chr(j), Chr(255) & Chr(64 + j))
                    Next
                    t = t.Replace(Chr(255), Chr(27))
                    outstr = outstr & "OL," & i & "," & t & vbNewLine
                End If
            Next

        Next

        Try
            ' Create a file to write to.
            Dim sw As StreamWriter = New StreamWriter(file_name)

            sw.Write(outstr)
            sw.Close()

            ' Only after a successful write does the page take the new file name, lose its dirty
            ' mark and enter the recent file list.
            m_FileName = file_name

            Me.Text = "tt-edit [" & FileTitle(file_name) & "]"
            m_DataDirty = False

            CommandBars.RecentFileList.Add(m_FileName)

            saveEnabled = False
            saveAsEnabled = False

        Catch ex As Exception
            MessageBox.Show("Error saving file " & file_name & vbCrLf & ex.Message, "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Save As: asks for a name, suggesting the last opened one, saves there and makes its folder
    ''' the one both file dialogs start in. Cancel saves nothing.
    ''' </summary>
    Private Sub SaveDataAs()

        SaveFileDialog1.FileName = OpenFileDialog1.FileName
        SaveFileDialog1.Filter = "TTI Files (*)|*.tti"
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            SaveData(SaveFileDialog1.FileName)
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveFileDialog1.FileName)
            SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveFileDialog1.FileName)
        End If

    End Sub

    ''' <summary>
    ''' Reads a TTI file in code page 1252 and rebuilds the subpage list. Each PN line closes the
    ''' subpage collected so far and starts a new one, so a file with n PN lines gives n subpages;
    ''' only the first three characters of PN are kept. OL lines set rows, with escape pairs turned
    ''' back into control codes and rows padded to 40.
    ''' </summary>
    Private Sub loadData(ByVal fileName As String)

        If Not File.Exists(fileName) Then
            MessageBox.Show("Error opening file", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The history belongs to the previous page and is dropped.
        urc.Clear()

        disableTimers()
        subpageList.clear()

        Dim i As Integer
        Dim tempPP = New pageProperties
        tempPP.row = New String(24) {}

        For i = 0 To 24
            tempPP.row(i) = Space(40)
        Next

        Dim canvasIndex As Integer = -1

        Try
            Dim lines = File.ReadAllLines(fileName, System.Text.Encoding.GetEncoding(1252))
            For Each line In lines
                If Strings.Left(line, 3) = "PN," Then
                    ' The first PN line has no earlier subpage to store.
                    If canvasIndex <> -1 Then

                        shiftDown(tempPP.row)
                        subpageList.insertPage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, False, -1)

                        tempPP = New pageProperties
                        tempPP.row = New String(24) {}

                        For i = 0 To 24
                            tempPP.row(i) = Space(40)
                        Next

                    Else
                        canvasIndex = 0
                    End If

                    tempPP.PN = Strings.Left(Strings.Mid(line, 4), 3)
                End If

                If Strings.Left(line, 3) = "CT," Then
                    tempPP.CT = Strings.Mid(line, 4)
                End If

                If Strings.Left(line, 3) = "DE," Then
                    tempPP.DE = Strings.Mid(line, 4)
                End If

                If Strings.Left(line, 3) = "PS," Then
                    tempPP.PS = Strings.Mid(line, 4)
                End If

                If Strings.Left(line, 3) = "FL," Then
                    tempPP.FL = Strings.Mid(line, 4)
                End If

                If Strings.Left(line, 3) = "OL," Then
                    For i = 0 To 31
                        ' Escape followed by code + 64 is turned back into the code, the reverse
                        ' of SaveData; escape "A" becomes 1.
                        line = line.Replace(Chr(27) & Chr(64 + i), Chr(i))
                    Next
                End If

                For i = 0 To 9
                    ' Rows 0–9 are accepted as "OL,5," or "OL,05,", rows 10–24 as "OL,12,".
                    If (Strings.Left(line, 5) = "OL," & i & ",") Then
                        tempPP.row(i) = Replace(line, "OL," & i & ",", "").PadRight(40)
                    End If
                    If (Strings.Left(line, 6) = "OL,0" & i & ",") Then
                        tempPP.row(i) = Replace(line, "OL,0" & i & ",", "").PadRight(40)
                    End If
                Next
                For i = 10 To 24
                    If (Strings.Left(line, 6) = "OL," & i & ",") Then
                        tempPP.row(i) = Replace(line, "OL," & i & ",", "").PadRight(40)
                    End If
                Next i
            Next

        Catch ex As Exception
            MessageBox.Show("Error loading file " & fileName & vbCrLf & ex.Message, "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' The last subpage is stored after the loop, also when reading stopped with an error or
        ' the file had no PN line.
        shiftDown(tempPP.row)
        subpageList.insertPage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, False, -1)
        subpageList.bringFocusTo(0)

        ' The cursor starts at the first row below the header.
        cursorX = 0
        cursorY = 1
        updateCursorPosition()

        ' The file becomes the current name and the page starts clean, including after a reading
        ' error reported above.
        m_FileName = fileName

        Me.Text = "tt-edit [" & FileTitle(m_FileName) & "]"
        m_DataDirty = False

        CommandBars.RecentFileList.Add(m_FileName)

        saveEnabled = False
        saveAsEnabled = False

        enableTimers()

    End Sub

    ''' <summary>
    ''' Clears the top bit of every character above 127 in all 25 rows, so 193 becomes 65. Each row
    ''' must be at least 40 long, which loadData's padding provides.
    ''' </summary>
    Private Sub shiftDown(s As String())

        Dim i As Integer
        Dim j As Integer

        For i = 0 To 24
            For j = 1 To 40
                If Asc(Mid$(s(i), j, 1)) > 127 Then
                    Mid$(s(i), j, 1) = Chr(Asc(Mid$(s(i), j, 1)) - 128)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Loads the selected subpage into the editor. PS is read as hex and written as 16 binary
    ''' digits; character 14 (bit 2) hides the header when set, and characters 7–9 (bits 9–7) give
    ''' charSet 0–7. Example: "C000" is 1100000000000000, so the header shows and charSet is 0. The
    ''' cursor, selection and undo history are reset for the new subpage.
    ''' </summary>
    Private Sub SubPages_indexChanged(lst As ArrayList) Handles subpageList.indexChanged

        If subpageList.count() > 0 Then

            Dim tempPP = CType(subpageList.getCurrentPagePP(), pageProperties)

            row = tempPP.row

            Dim PS As String

            If tempPP.PS = "" Then
                ' An empty PS counts as all zeros.
                PS = "0000000000000000"
            Else
                PS = Convert.ToString(Convert.ToInt64(tempPP.PS, 16), 2).PadLeft(16, "0"c)
            End If

            showHeader = (Mid(PS, 14, 1) = "0")

            If Mid(PS, 7, 3) = "000" Then charSet = 0
            If Mid(PS, 7, 3) = "001" Then charSet = 1
            If Mid(PS, 7, 3) = "010" Then charSet = 2
            If Mid(PS, 7, 3) = "011" Then charSet = 3
            If Mid(PS, 7, 3) = "100" Then charSet = 4
            If Mid(PS, 7, 3) = "101" Then charSet = 5
            If Mid(PS, 7, 3) = "110" Then charSet = 6
            If Mid(PS, 7, 3) = "111" Then charSet = 7

            drawPage()
            cursorX = 0
            cursorY = 1
            updateCursorPosition()
            clearSelection()
            urc.Clear()
            ' The page as switched to is the first item, so Undo walks back to it and no further.
            urc.AddItem(ArrayCopyRow())
            undoEnabled = urc.CanUndo
            redoEnabled = urc.CanRedo

        End If

    End Sub

    Private Sub ExitToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancels closing when DataSafe returns False; otherwise saves window placement, view options
    ''' and command bar layout under APP_NAME.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If DataSafe() = False Then

            e.Cancel = True

        Else

            SaveSetting(APP_NAME, "Settings", "windowState", WindowState)
            SaveSetting(APP_NAME, "Settings", "left", Left)
            SaveSetting(APP_NAME, "Settings", "top", Top)
            SaveSetting(APP_NAME, "Settings", "width", Width)
            SaveSetting(APP_NAME, "Settings", "height", Height)

            SaveSetting(APP_NAME, "Settings", "allowBlack", allowBlack)
            SaveSetting(APP_NAME, "Settings", "showHiddenInfo", showHiddenInfo)
            SaveSetting(APP_NAME, "Settings", "showGrid", showGrid)
            SaveSetting(APP_NAME, "Settings", "showBox", showBox)
            SaveSetting(APP_NAME, "Settings", "showScanlines", showScanlines)
            SaveSetting(APP_NAME, "Settings", "showControlCodes", showControlCodes)

            CommandBars.SaveCommandBars(APP_NAME, "Settings", "commandbarlayout")

        End If

    End Sub

    ''' <summary>
    ''' Ends any selection and disarms the tool, then redraws so the frame disappears.
    ''' </summary>
    Private Sub clearSelection()

        currentDrag.drawDrag = False
        currentDrag.selectedRect = Nothing
        drawType = ""

        textStartSelectionY = -1
        textStartSelectionX = -1
        textEndSelectionY = -1
        textEndSelectionX = -1

        drawPage()

    End Sub

    ''' <summary>
    ''' True only when the first of several subpages is selected.
    ''' </summary>
    Function firstPage() As Boolean

        If (CInt(subpageList.currentSelectedItems(0)) = 0) And (subpageList.count() > 1) Then
            Firstpage = True
        Else
            Firstpage = False
        End If

    End Function

    ''' <summary>
    ''' Appends a subpage holding the given rows; its header fields stay Nothing.
    ''' </summary>
    Sub addT42page(T42rows() As String)

        Dim tempPP As pageProperties

        tempPP.row = T42rows
        subpageList.insertPage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, True, -1)

    End Sub

    ''' <summary>
    ''' Builds a new subpage from the selected one's header fields and a copy of the current rows,
    ''' passing the selected index to insertPage.
    ''' </summary>
    Private Sub SubPagesInsert(sender As Object, e As EventArgs)

        Dim tempPP = CType(subpageList.getCurrentPagePP(), pageProperties)
        tempPP.row = ArrayCopyRow()

        subpageList.insertPage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, True, CInt(subpageList.currentSelectedItems(0)))

    End Sub

    ''' <summary>
    ''' The only remaining subpage is never deleted; otherwise the selected subpages go after
    ''' confirmation.
    ''' </summary>
    Private Sub SubPagesDelete(sender As Object, e As EventArgs)

        If subpageList.count() = 1 Then
            MessageBox.Show("The last subpage cannot be deleted", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If (MsgBox("Are you sure you want to delete the selected subpage?", MsgBoxStyle.YesNo, "Confirm Delete") = MsgBoxResult.Yes) Then
            subpageList.deleteSelectedPages()
        End If

    End Sub

    ''' <summary>
    ''' The dialog edits a copy of the selected subpage's properties. On OK the copy is stored
    ''' without a new thumbnail and the index-changed handler runs again so header visibility and
    ''' charset from PS take effect.
    ''' </summary>
    Private Sub SubPagesProperties(sender As Object, e As EventArgs)

        propertiesDialogReturns.pp = CType(subpageList.getCurrentPagePP(), pageProperties)

        disableTimers()

        Dim returnValue As DialogResult = FormProperties.ShowDialog()
        FormProperties.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            subpageList.updatePage(Nothing, propertiesDialogReturns.pp, CInt(subpageList.currentSelectedItems(0)))
            ' Running the handler again also resets cursor, selection and undo history.
            SubPages_indexChanged(subpageList.currentSelectedItems)
            enableTimers()
        End If

    End Sub

    Sub SubPagesMoveUp()
        subpageList.moveCurrentPageUp()
    End Sub

    Sub SubPagesMoveDown()
        subpageList.moveCurrentPageDown()
    End Sub

    ''' <summary>
    ''' Prints the current page rendered at size index 16, centred on the paper, with the
    ''' application name near the top left.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim p = renderer.generateBitmap(row, 16, charSet, False, True, True, False, allowBlack, False, Nothing)
        e.Graphics.DrawImage(p, Convert.ToSingle(e.PageBounds.Width - p.Width) / 2, Convert.ToSingle(e.PageBounds.Height - p.Height) / 2, CSng(p.Width), CSng(p.Height))
        e.Graphics.DrawString(APP_NAME, New Font("Arial", 16), Brushes.Black, 95, 70)
        p.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a screen-sized overlay for PictureBox3: in every band of three pixel rows the first
    ''' and third are drawn in translucent black and the middle one left transparent, across the
    ''' first 1121 columns.
    ''' </summary>
    Private Sub drawScanlinesOnPicturebox()

        Dim bmp As Bitmap = New Bitmap(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        Dim graphicsObject As Graphics = Graphics.FromImage(bmp)

        Dim penTransparent As New Pen(Color.FromArgb(0, 0, 0, 0), 1)
        Dim penGrey As New Pen(Color.FromArgb(80, 0, 0, 0), 1)

        Dim y As Integer = 0

        While y <= bmp.Height
            graphicsObject.DrawLine(penGrey, 0, y, 1121, y)
            graphicsObject.DrawLine(penTransparent, 0, y + 1, 1121, y + 1)
            graphicsObject.DrawLine(penGrey, 0, y + 2, 1121, y + 2)
            y = y + 3
        End While

        PictureBox3.Image = bmp
        graphicsObject.Dispose()

        penTransparent.Dispose()
        penGrey.Dispose()

    End Sub

    ''' <summary>
    ''' Returns a new 25-element array holding the current strings. Because Mid assignments replace
    ''' elements of row rather than altering a string in place, later edits do not reach the copy.
    ''' </summary>
    Private Function ArrayCopyRow() As String()

        Dim rowCopy(24) As String

        Array.Copy(row, rowCopy, row.Length)

        Return rowCopy

    End Function

    ''' <summary>
    ''' Eight-digit binary text of a value; toDecimal reads such text back.
    ''' </summary>
    Private Function toBinary(ByVal i As Integer) As String

        Return Convert.ToString(i, 2).PadLeft(8, "0"c)

    End Function

    Public Function toDecimal(ByVal input As String) As Integer

        Return Convert.ToInt32(input, 2)

    End Function

    ''' <summary>
    ''' The part after the last backslash, the whole name when there is none, and empty for Nothing
    ''' or empty input.
    ''' </summary>
    Public Function FileTitle(ByVal file_name As String) As String

        If (file_name = vbNullString) Then

            FileTitle = ""

        Else

            Dim chr_pos As Integer = file_name.LastIndexOf("\")

            If (chr_pos >= 0) Then
                FileTitle = file_name.Substring(chr_pos + 1)
            Else
                FileTitle = file_name
            End If
        End If

    End Function

    ''' <summary>
    ''' Default line settings: width 1, solid, not animated.
    ''' </summary>
    Private Sub resetLine()

        lineDialogReturns.drawThickness = 1
        lineDialogReturns.drawAnimated = False
        lineDialogReturns.drawBrushBinary = ""

    End Sub

    ''' <summary>
    ''' Default pattern: every bit of the 8×8 fill brush set, a 1-pixel brush, and a mask allowing
    ''' every pixel; the mask bounds 0–80 and 0–72 are inclusive, one larger than the canvas.
    ''' </summary>
    Private Sub resetPattern()

        patternDialogReturns.bitsBrush = New Integer(7) {}
        patternDialogReturns.bitsBrush(0) = 255
        patternDialogReturns.bitsBrush(1) = 255
        patternDialogReturns.bitsBrush(2) = 255
        patternDialogReturns.bitsBrush(3) = 255
        patternDialogReturns.bitsBrush(4) = 255
        patternDialogReturns.bitsBrush(5) = 255
        patternDialogReturns.bitsBrush(6) = 255
        patternDialogReturns.bitsBrush(7) = 255

        patternDialogReturns.thickness = 1

        Dim patArray(80, 72) As Boolean
        Dim x As Integer
        Dim y As Integer
        For x = 0 To 80
            For y = 0 To 72
                patArray(x, y) = True
            Next
        Next

        patternDialogReturns.patternArray = patArray

    End Sub

    ''' <summary>
    ''' The simple tools arm themselves with default settings and take the drawing baseline at once.
    ''' </summary>
    Private Sub drawPixels()

        drawType = "pixel"
        resetPattern()
        setupBeforeDrawing()

    End Sub

    Private Sub drawLine()

        drawType = "line"
        resetLine()
        setupBeforeDrawing()

    End Sub

    Private Sub drawCircle()

        drawType = "circle"
        resetLine()
        setupBeforeDrawing()

    End Sub

    Private Sub drawRectangle()

        drawType = "rectangle"
        resetLine()
        setupBeforeDrawing()

    End Sub

    ''' <summary>
    ''' The "more" tools show their dialog with timers stopped and arm only when it returns OK.
    ''' </summary>
    Private Sub drawpixelsmore()

        disableTimers()

        Dim returnValue As DialogResult = FormPattern.ShowDialog()
        FormPattern.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "pixelmore"
            setupBeforeDrawing()
        End If

    End Sub

    Private Sub drawLinemore()

        disableTimers()

        Dim returnValue As DialogResult = FormLine.ShowDialog()
        FormLine.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "linemore"
            setupBeforeDrawing()
        End If

    End Sub

    Private Sub drawCirclemore()

        disableTimers()

        Dim returnValue As DialogResult = FormLine.ShowDialog()
        FormLine.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "circlemore"
            setupBeforeDrawing()
        End If

    End Sub

    Private Sub drawRectanglemore()

        disableTimers()

        Dim returnValue As DialogResult = FormLine.ShowDialog()
        FormLine.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "rectanglemore"
            setupBeforeDrawing()
        End If

    End Sub

    Private Sub drawFill()

        drawType = "fill"
        resetPattern()
        setupBeforeDrawing()

    End Sub

    ''' <summary>
    ''' Here the baseline is taken before the dialog opens, so it is saved even when the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub drawFillmore()

        disableTimers()

        setupBeforeDrawing()
        ' Fill takes no size; the pixel brush gets its own back after the dialog.
        Dim pixelThickness As Integer = patternDialogReturns.thickness
        patternDialogReturns.thickness = -1

        Dim returnValue As DialogResult = FormPattern.ShowDialog()
        FormPattern.Dispose()
        patternDialogReturns.thickness = pixelThickness

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "fillmore"
        End If

    End Sub

    ''' <summary>
    ''' Baseline first, then the font dialog; the text tool is armed only on OK.
    ''' </summary>
    Private Sub drawText()

        disableTimers()

        setupBeforeDrawing()

        Dim returnValue As DialogResult = FormFont.ShowDialog()
        FormFont.Dispose()

        enableTimers()

        If returnValue = DialogResult.OK Then
            drawType = "text"
        End If

    End Sub

    ''' <summary>
    ''' Redraws the current shape from the baseline: rows and cell properties are restored, the
    ''' shape is drawn onto a copy of the baseline pixels and converted back into mosaic characters.
    ''' The rectangle becomes 80×72 coordinates by dividing by the pixel snap. Example: a canvas 800
    ''' wide gives snap 10, so x = 100 and width 50 become p = 10 and r = 4.
    ''' </summary>
    Private Sub draw()

        disableTimers()

        Dim p As Integer = CInt(currentDrag.selectedRect.X / currentDrag.snapWidth)
        Dim q As Integer = CInt(currentDrag.selectedRect.Y / currentDrag.snapHeight)
        Dim r As Integer = (CInt(currentDrag.selectedRect.Width / currentDrag.snapWidth)) - 1
        Dim s As Integer = (CInt(currentDrag.selectedRect.Height / currentDrag.snapHeight)) - 1

        Array.Copy(rowBeforeDraw, row, rowBeforeDraw.Length)
        ' Restoring the properties makes bitmapToTeletext choose mosaic cells by the page before
        ' the stroke.
        charProps = charpropsBeforeDraw

        Dim bmp As Bitmap = New Bitmap(80, 72)
        Dim g As Graphics = Graphics.FromImage(bmp)

        g.DrawImage(rowBeforeDrawBMP, 0, 0, 80, 72)

        Dim linePen As New Pen(colorWhite)
        linePen.Width = 1

        ' A nonzero line thickness applies the dialog's width and dash pattern; a pattern with one
        ' entry or none leaves the pen solid.
        If lineDialogReturns.drawThickness <> 0 Then
            Dim brushArray() As Single = binaryToBrushArray(lineDialogReturns.drawBrushBinary, lineDialogReturns.drawThickness)
            If brushArray.Length > 1 Then
                linePen.DashStyle = DashStyle.Custom
                linePen.DashPattern = brushArray
                ' Starting the dash offset at the pattern's full length gives a fixed phase;
                ' drawAnimation subtracts the subpage index from it, so the pattern shifts one
                ' unit per subpage.
                linePen.DashOffset = brushArraySum(brushArray)
            End If

            linePen.Width = lineDialogReturns.drawThickness
        End If

        draw2(g, linePen, p, q, r, s, bmp)
        g.Dispose()
        linePen.Dispose()

        bitmapToTeletext(bmp, row)
        drawPage()

        ' Pixel strokes accumulate: the result becomes the baseline for the next move, so the
        ' brush leaves a trail instead of a single stamp.
        If drawType = "pixel" Or drawType = "pixelmore" Then
            rowBeforeDrawBMP = bmp
        End If

        enableTimers()

    End Sub

    ''' <summary>
    ''' Repeats the current shape on every subpage after the first, each with its own mosaic cells
    ''' and a dash offset lowered by the subpage index, then stores the rows and a new thumbnail.
    ''' charProps is given back the current subpage's cells at the end.
    ''' </summary>
    Private Sub drawAnimation()

        disableTimers()
        Dim currentCharProps = charProps

        For i As Integer = 1 To subpageList.count() - 1

            Dim tempPP = CType(subpageList.getPagePP(i), pageProperties)

            ' Rendered only to obtain that subpage's cell properties for drawPixelBitmap and
            ' bitmapToTeletext.
            Dim bmp As Bitmap = renderer.generateBitmap(tempPP.row, currentFontSize, charSet, False, False, False, False, allowBlack, False, Nothing)
            charProps = bmp.Tag
            bmp = New Bitmap(80, 72)
            Dim g As Graphics = Graphics.FromImage(bmp)

            drawPixelBitmap(bmp)

            Dim p As Integer = CInt(currentDrag.selectedRect.X / currentDrag.snapWidth)
            Dim q As Integer = CInt(currentDrag.selectedRect.Y / currentDrag.snapHeight)
            Dim r As Integer = (CInt(currentDrag.selectedRect.Width / currentDrag.snapWidth)) - 1
            Dim s As Integer = (CInt(currentDrag.selectedRect.Height / currentDrag.snapHeight)) - 1

            Dim linePen As New Pen(colorWhite)

            Dim holdArray() As Single = binaryToBrushArray(lineDialogReturns.drawBrushBinary, lineDialogReturns.drawThickness)

            If holdArray.Length > 1 Then
                linePen.DashStyle = DashStyle.Custom
                linePen.DashPattern = holdArray
                linePen.DashOffset = brushArraySum(holdArray) - i
            End If

            linePen.Width = lineDialogReturns.drawThickness

            draw2(g, linePen, p, q, r, s, bmp)

            bitmapToTeletext(bmp, tempPP.row)

            subpageList.updatePage(renderer.generateBitmap(tempPP.row, thumbnailFontSize, charSet, False, False, True, False, allowBlack, False, Nothing), tempPP, i)

            g.Dispose()

        Next
        charProps = currentCharProps
        enableTimers()

    End Sub

    ''' <summary>
    ''' Draws the current tool's shape into the 80×72 bitmap at (x, y) with extent (w, h). bmp is
    ''' ByRef because the fill replaces the bitmap object.
    ''' </summary>
    Private Sub draw2(g As Graphics, linePen As Pen, x As Integer, y As Integer, w As Integer, h As Integer, ByRef bmp As Bitmap)

        Select Case drawType

            Case "line", "linemore"
                ' Lines start at the mouse-down corner chosen by reverseType, so a dash pattern
                ' always begins where the drag began.
                If currentDrag.reverseType = 1 Then g.DrawLine(linePen, x + w, y + h, x, y)
                If currentDrag.reverseType = 2 Then g.DrawLine(linePen, x, y + h, x + w, y)
                If currentDrag.reverseType = 3 Then g.DrawLine(linePen, x + w, y, x, y + h)
                If currentDrag.reverseType = 4 Then g.DrawLine(linePen, x, y, x + w, y + h)
            Case "circle", "circlemore"
                g.DrawEllipse(linePen, x, y, w, h)
            Case "rectangle", "rectanglemore"
                g.DrawRectangle(linePen, x, y, w, h)
            Case "pixel", "pixelmore"
                Dim sx As Integer
                Dim sy As Integer

                ' The pixel brush is placed at the pointer corner, the one opposite the mouse-down
                ' point.
                If currentDrag.reverseType = 1 Then
                    sx = x
                    sy = y
                End If
                If currentDrag.reverseType = 2 Then
                    sx = x + w
                    sy = y
                End If
                If currentDrag.reverseType = 3 Then
                    sx = x
                    sy = y + h
                End If
                If currentDrag.reverseType = 4 Then
                    sx = x + w
                    sy = y + h
                End If

                ' A square of thickness pixels centred on that point, pulled inside the top and
                ' left edges and clipped at the right and bottom, is painted where the pattern
                ' mask allows. Example: thickness 3 at (10, 5) covers columns 9–11 and rows 4–6.
                Dim minX As Integer = sx - CInt(Fix(patternDialogReturns.thickness / 2))
                Dim minY As Integer = sy - CInt(Fix(patternDialogReturns.thickness / 2))

                minX = Math.Max(0, minX)
                minY = Math.Max(0, minY)

                Dim i, j As Integer

                For i = minX To minX + patternDialogReturns.thickness - 1
                    For j = minY To minY + patternDialogReturns.thickness - 1
                        If i < 80 And j < 72 Then
                            If (patternDialogReturns.patternArray(i, j)) = True Then
                                bmp.SetPixel(i, j, colorWhite)
                            End If
                        End If
                    Next
                Next
            Case "fill", "fillmore"

                ' Fills the area connected to the clicked pixel using the brush built from
                ' patternDialogReturns.bitsBrush.
                FloodFill(bmp, colorWhite, x, y)

            Case "text"

                If (Not (IsNothing(fontDialogReturns))) Then

                    Dim hdc As IntPtr = g.GetHdc
                    ' Builds a GDI font from the dialog: size as height, weight 700 when bold,
                    ' italic and underline from the check boxes, and the chosen face name; it is
                    ' deleted again once the text is drawn.
                    Dim hFont As Long = CreateFont(fontDialogReturns.size, 0, 0, 0,
                                    IIf(fontDialogReturns.chbBold = True, 700, 0),
                                    CInt(fontDialogReturns.chbItalic),
                                    CInt(fontDialogReturns.chbUnderline),
                                    0, 0, 0, 0, 3, 0, fontDialogReturns.selectedFontFamily)

                    SelectObject(hdc, hFont)

                    SetTextColor(hdc, colorWhiteWin32)
                    SetBkMode(hdc, 1)

                    TextOut(hdc, x, y, fontDialogReturns.text, Len(fontDialogReturns.text))

                    DeleteObject(hFont)
                    ' The device context must be released before the bitmap is used through GDI+
                    ' again, which bitmapToTeletext does next.
                    g.ReleaseHdc()

                End If

                ' clearSelection also empties drawType, so each use of the text tool places one
                ' text.
                clearSelection()

        End Select

    End Sub

    ''' <summary>
    ''' Total length of a dash pattern.
    ''' </summary>
    Private Function brushArraySum(brush() As Single) As Single

        Dim s As Single

        For i = 0 To brush.Length - 1
            s += brush(i)
        Next

        Return s

    End Function

    ''' <summary>
    ''' Turns the 80×72 bitmap back into mosaic characters: each 2×3 block gives bits 1, 2, 4, 8,
    ''' 16, 32 for its white pixels, passed through valueToMosaic. Only cells that charProps marks
    ''' as mosaic are written, so drawing never turns text cells into graphics. Example: only the
    ''' top two pixels white give 3, written as character 35.
    ''' </summary>
    Private Sub bitmapToTeletext(bmp As Bitmap, ByRef rw() As String)

        For i As Integer = 0 To 79 Step 2
            For j As Integer = 0 To 71 Step 3

                Dim cX As Integer = CInt(Fix(i / 2))
                Dim cY As Integer = CInt(Fix(j / 3))

                If charProps(cX, cY).mosaic > -1 Then

                    Dim t As Integer = 0

                    If bmp.GetPixel(i, j) = colorWhite Then t = t Or 1
                    If bmp.GetPixel(i + 1, j) = colorWhite Then t = t Or 2
                    If bmp.GetPixel(i, j + 1) = colorWhite Then t = t Or 4
                    If bmp.GetPixel(i + 1, j + 1) = colorWhite Then t = t Or 8
                    If bmp.GetPixel(i, j + 2) = colorWhite Then t = t Or 16
                    If bmp.GetPixel(i + 1, j + 2) = colorWhite Then t = t Or 32

                    Mid(rw(cY), cX + 1, 1) = Chr(valueToMosaic(t))

                End If

            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Realigns the selected slice of each row: 0 left, 1 centre, 2 right. The slice is trimmed,
    ''' then padded back with spaces. Example: a 10-cell slice holding "abcd" gets six spaces after
    ''' it for left and six before it for right.
    ''' </summary>
    Private Sub alignText(param As Integer)

        Dim a As String
        Dim len1 As Integer
        Dim len2 As Integer

        If textStartSelectionX <> -1 Then

            For i As Integer = textStartSelectionY To textEndSelectionY

                a = Trim$(Mid$(row(i), textStartSelectionX + 1, textEndSelectionX - textStartSelectionX + 1))
                len1 = Len(a)
                len2 = textEndSelectionX - textStartSelectionX

                Select Case param
                    Case 0
                        a = a & Space(len2 - len1 + 1)
                    Case 1
                        a = a.PadLeft(CInt(((len2 - len1) / 2) + len1)).PadRight(len2 + 1)
                    Case 2
                        a = Space(len2 - len1 + 1) & a
                End Select
                Mid$(row(i), textStartSelectionX + 1, textEndSelectionX - textStartSelectionX + 1) = a
            Next

            drawPage()
            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Works on mosaic pixels inside the selection: the cell rectangle is converted to pixels
    ''' (columns × 2, rows × 3), then shifted by one pixel left, up, right or down with the vacated
    ''' edge drawn black, or inverted for 4. Only mosaic cells are written back.
    ''' </summary>
    Private Sub moveMosaics(param As Integer)

        If textStartSelectionX <> -1 Then

            disableTimers()

            ' selectedRect is in cell units here, because without a tool the snap is one cell.
            Dim x As Integer = CInt(currentDrag.selectedRect.X / currentDrag.snapWidth) * 2
            Dim y As Integer = CInt(currentDrag.selectedRect.Y / currentDrag.snapHeight) * 3
            Dim w As Integer = (CInt(currentDrag.selectedRect.Width / currentDrag.snapWidth)) * 2
            Dim h As Integer = (CInt(currentDrag.selectedRect.Height / currentDrag.snapHeight)) * 3

            Dim bmp As Bitmap = New Bitmap(80, 72)
            drawPixelBitmap(bmp)

            Dim g As Graphics = Graphics.FromImage(bmp)
            Dim p As New Pen(colorBlack)
            ' Overlapping copies within one bitmap are not safe, so the shifts read from a copy.
            Dim sourceBMP As New Bitmap(bmp)
            Select Case param

                Case 0  'Left
                    ' The copy is drawn onto the bitmap one pixel over, then the edge left behind
                    ' is cleared with a black line, which lights both its end points.
                    g.DrawImage(sourceBMP, x, y, New RectangleF(x + 1, y, w - 1, h), Drawing.GraphicsUnit.Pixel)
                    w = w - 1
                    g.DrawLine(p, x + w, y, x + w, y + h - 1)
                Case 1 'Up
                    g.DrawImage(sourceBMP, x, y, New RectangleF(x, y + 1, w, h - 1), Drawing.GraphicsUnit.Pixel)
                    h = h - 1
                    g.DrawLine(p, x, y + h, x + w - 1, y + h)
                Case 2 'Right
                    g.DrawImage(sourceBMP, x + 1, y, New RectangleF(x, y, w - 1, h), Drawing.GraphicsUnit.Pixel)
                    w = w - 1
                    g.DrawLine(p, x, y, x, y + h - 1)
                Case 3 'Down
                    g.DrawImage(sourceBMP, x, y + 1, New RectangleF(x, y, w, h - 1), Drawing.GraphicsUnit.Pixel)
                    h = h - 1
                    g.DrawLine(p, x, y, x + w - 1, y)
                Case 4 'Invert
                    ' Inversion turns exact white into black and any other colour into white.
                    For i As Integer = x To x + w - 1
                        For j As Integer = y To y + h - 1
                            Dim pixelColor As Color
                            pixelColor = bmp.GetPixel(i, j)
                            If pixelColor = colorWhite Then
                                pixelColor = colorBlack
                            Else
                                pixelColor = colorWhite
                            End If
                            bmp.SetPixel(i, j, pixelColor)
                        Next
                    Next
            End Select

            g.Dispose()
            p.Dispose()
            sourceBMP.Dispose()

            bitmapToTeletext(bmp, row)
            drawPage()


            enableTimers()

            updateUndoBufferAfterOperation()

        End If

    End Sub

    ''' <summary>
    ''' Lets other forms read a subpage's properties; a Nothing from the list becomes a default
    ''' structure.
    ''' </summary>
    Function getPP(i As Integer) As pageProperties
        Dim pp = subpageList.getPagePP(i)

        If pp Is Nothing Then
            Return Nothing
        End If

        Return CType(pp, pageProperties)
    End Function

    ''' <summary>
    ''' Number of subpages, for other forms.
    ''' </summary>
    Function getPPCount() As Integer
        Return subpageList.count()
    End Function

    Private Function isBitSet(ByVal b As Integer, ByVal pos As Integer) As Boolean
        Return ((b And (1 << pos)) <> 0)
    End Function

    ''' <summary>
    ''' With no tool, selects the word under the pointer: it scans left and right from the clicked
    ''' cell until a graphics cell or a character below "!" (space or control code). Example: "
    ''' HELLO  " clicked on column 4 stops at columns 1 and 7, selecting columns 2–6.
    ''' </summary>
    Private Sub Picturebox1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDoubleClick

        If drawType = "" Then

            Dim col As Integer = CInt(Fix(e.Location.Y / currentDrag.snapHeight))
            Dim startCursor As Integer = CInt(Fix(e.Location.X / currentDrag.snapWidth))
            Dim endCursor As Integer = startCursor

            For startCursor = startCursor To 0 Step -1
                If (charProps(startCursor, col).isGraphics Or Mid(row(col), startCursor + 1, 1) < "!") = True Then
                    Exit For
                End If
            Next
            ' Steps back onto the first word character; a scan that runs past column 0 ends at -1
            ' and lands on 0.
            startCursor += 1

            For endCursor = endCursor To 39
                If (charProps(endCursor, col).isGraphics Or Mid(row(col), endCursor + 1, 1) < "!") Then
                    Exit For
                End If
            Next

            currentDrag.drawDrag = True
            currentDrag.snapWidth = PictureBox1.Width / 40
            currentDrag.snapHeight = PictureBox1.Height / 25
            currentDrag.selectedRect.X = CInt(currentDrag.snapWidth * startCursor)
            currentDrag.selectedRect.Y = CInt(Fix(e.Location.Y / currentDrag.snapHeight) * currentDrag.snapHeight)
            currentDrag.selectedRect.Width = CInt(currentDrag.snapWidth * (endCursor - startCursor))
            currentDrag.selectedRect.Height = CInt(currentDrag.snapHeight)

            textStartSelectionX = startCursor
            textStartSelectionY = CInt(Fix(currentDrag.mouseDownPos.Y / currentDrag.snapHeight))
            textEndSelectionX = endCursor - 1
            textEndSelectionY = textStartSelectionY
            drawPage()

        End If

    End Sub

    Private Sub debugMode(pane As XtremeCommandBars.StatusBarPane)

        Dim gfx = Graphics.FromImage(New Bitmap(80, 72))
        Dim hdc = gfx.GetHdc
        gfx.Dispose()

        MsgBox("ok")

    End Sub

    ''' <summary>
    ''' Turns a 0/1 string into dash lengths, dashes first, by splitting at every change between 0
    ''' and 1 and taking run lengths. A leading 0 gets a zero-length dash first so runs of 0 still
    ''' fall on gaps, and a trailing zero entry is removed. Example: "1100" gives {2, 2}, "0011"
    ''' gives {0, 2, 2}; "11" gives {2} and an empty string no entries, which callers treat as a
    ''' solid line.
    ''' </summary>
    Private Function binaryToBrushArray(b As String, thickness As Integer) As Single()

        Dim brushArray() As Single

        Dim brushPointer As Integer = 0

        b = b.Replace("01", "0|1")
        b = b.Replace("10", "1|0")

        Dim bArray() As String = b.Split("|")
        Dim i As Integer

        If Microsoft.VisualBasic.Left(b, 1) = "0" Then
            ReDim Preserve brushArray(brushPointer)
            brushArray(brushPointer) = 0
            brushPointer += 1
        End If

        For i = 0 To bArray.Length - 1
            ReDim Preserve brushArray(brushPointer)
            brushArray(brushPointer) = Len(bArray(i))
            brushPointer += 1
        Next

        'Special case. If the pattern ends with 1, add a shim:
        If Microsoft.VisualBasic.Right(b, 1) = "1" Then
            ReDim Preserve brushArray(brushPointer)
            brushArray(brushPointer) = 0
            brushPointer += 1
        End If

        If brushArray(brushArray.Length - 1) = 0 Then
            ReDim Preserve brushArray(brushArray.Length - 2)
        End If

        Return brushArray

    End Function

    ''' <summary>
    ''' Flood-fills mbmp through GDI: the bitmap is copied into a 24-bit DIB section, an 8×8 pattern
    ''' brush is made from patternDialogReturns.bitsBrush, the region of the start pixel's colour is
    ''' filled from (x, y), and mbmp is replaced by a new Bitmap made from the DIB.
    ''' </summary>
    Private Sub FloodFill(ByRef mbmp As Bitmap, ByVal col As Color, ByVal x As Integer, ByVal y As Integer)

        Dim dc1 As IntPtr = CreateCompatibleDC(IntPtr.Zero)
        Dim DC2 As IntPtr = CreateCompatibleDC(IntPtr.Zero)

        Dim bi As BITMAPINFOHEADER
        bi.biBitCount = 24
        bi.biHeight = mbmp.Height
        bi.biSize = Runtime.InteropServices.Marshal.SizeOf(bi)
        bi.biWidth = mbmp.Width
        bi.biPlanes = 1 'always 1 ; Sollte so auch bleiben ;)

        Dim pBit As IntPtr
        Dim hBitmap As IntPtr = mbmp.GetHbitmap
        Dim hOldBitmap As IntPtr = SelectObject(dc1, hBitmap)

        Dim hBitmap2 As IntPtr = CreateDIBSection(DC2, bi, 0, pBit, 0, 0)
        Dim hOldBitmap2 As IntPtr = SelectObject(DC2, hBitmap2)

        BitBlt(DC2, 0, 0, mbmp.Width, mbmp.Height, dc1, 0, 0, &HCC0020) '&HCC0020 = SrcCopy
        GdiFlush()

        Dim patternBitmap As New Bitmap(8, 8)

        Dim i As Integer
        Dim o As Integer

        i = 0
        ' Each bitsBrush entry is one brush row, with bit 7 as the leftmost pixel. Example: &HAA
        ' sets columns 0, 2, 4 and 6.
        For Each brushRow As Integer In patternDialogReturns.bitsBrush
            For o = 0 To 7
                If isBitSet(brushRow, 7 - o) Then
                    patternBitmap.SetPixel(o, i, Color.White)
                End If
            Next
            i = i + 1
        Next

        Dim hBr1 As IntPtr
        Dim hPattern As IntPtr = patternBitmap.GetHbitmap
        hBr1 = CreatePatternBrush(hPattern)
        '
        SelectObject(DC2, hBr1)
        'à Mit diesem Call wird unser gewünschter Bereich (pulsiert) gefüllt. Geändert werden müssen lediglich die letzen 3 Parameter.
        ' Die ersten können einfach so bleiben, denn sie übergeben das device-context, in dem wir malen wollen, die Start-Koordinaten (X und Y) an denen unsere Füllung starten soll. Und den Zentrumswert

        ExtFloodFill(DC2, x, y, GetPixel(DC2, x, y), 1) 'Endlich mal ein Befehl, der uns die Arbeit abnimmt.

        ' Replacing the ByRef argument hands the filled bitmap back through draw2 to draw, which
        ' converts it next.
        mbmp = Image.FromHbitmap(hBitmap2) 'à Daraus machen wir wieder ein Bitmap

        'ab hier: nur noch den Müll wegräumen

        DeleteObject(SelectObject(DC2, hBitmap2))
        DeleteObject(SelectObject(dc1, hBitmap))

        DeleteObject(pBit)
        DeleteObject(hOldBitmap2)
        DeleteObject(hOldBitmap)
        DeleteObject(hBitmap2)

        DeleteDC(DC2) '; Device Context freigeben
        DeleteDC(dc1)
        DeleteObject(hBr1)
        DeleteObject(hPattern)
        patternBitmap.Dispose()

    End Sub

    ''' <summary>
    ''' Saves the page as a two-frame GIF, rendered at size index 16 with the blink-phase flag off
    ''' and then on, with timing values 999 and 333.
    ''' </summary>
    Sub saveAsAnimatedBlink(fileToWrite As String)

        Dim gifPage1 As New List(Of Bitmap)
        Dim gifTiming() As Integer = New Integer(1) {}

        Dim bmp As Bitmap

        bmp = renderer.generateBitmap(row, 16, charSet, False, False, True, False, allowBlack, False, Nothing)
        gifTiming(0) = 999
        gifPage1.Add(bmp)

        bmp = renderer.generateBitmap(row, 16, charSet, False, True, True, False, allowBlack, False, Nothing)
        gifTiming(1) = 333
        gifPage1.Add(bmp)

        CreateAnimatedGif.AssembleGIF(fileToWrite, gifPage1, gifTiming)
        gifPage1.ForEach(Sub(frame) frame.Dispose())

    End Sub

    ''' <summary>
    ''' One GIF frame per subpage at size index 16, all with the same delay from the export dialog.
    ''' </summary>
    Sub saveToAnimatedGif(ByVal fileToWrite As String, ByVal time As Integer)

        Dim gifPage As New List(Of Bitmap)
        Dim gifTiming() As Integer = New Integer(subpageList.count() - 1) {}

        Dim bmp As Bitmap = Nothing
        For i As Integer = 0 To subpageList.count - 1

            Dim tempPP = CType(subpageList.getPagePP(i), pageProperties)

            bmp = renderer.generateBitmap(tempPP.row, 16, charSet, False, True, True, False, allowBlack, False, Nothing)
            gifTiming(i) = time
            gifPage.Add(bmp)

        Next

        CreateAnimatedGif.AssembleGIF(fileToWrite, gifPage, gifTiming)
        gifPage.ForEach(Sub(frame) frame.Dispose())

    End Sub

    ''' <summary>
    ''' Copies up to six characters of the delay box into the dialog's index 0 before it closes,
    ''' where the Execute handler checks it with IsNumeric.
    ''' </summary>
    Private Sub SaveANIGIFDialog1_OnFileOk() Handles SaveANIGIFDialog1.OnFileOk

        SaveANIGIFDialog1(0) = Strings.Left(SaveANIGIFDialog1.GetEditBoxText(1304), 6)

    End Sub

    ''' <summary>
    ''' Dispatches every menu and toolbar command by control id; modal dialogs run with the timers
    ''' stopped.
    ''' </summary>
    Private Sub CommandBars_Execute(ByVal sender As Object, ByVal e As AxXtremeCommandBars._DCommandBarsEvents_ExecuteEvent) Handles CommandBars.Execute

        Select Case e.control.Id

            Case ID_FILE_IMPORTPAGESFROMT

                disableTimers()
                FormT42.ShowDialog()
                FormT42.Close()
                enableTimers()

            Case ID_FILE_IMPORTIMAGE

                disableTimers()

                OpenFileDialog1.Title = "Open an Image File"
                OpenFileDialog1.FileName = "*.jpg;*.png"
                OpenFileDialog1.Filter = "Image Files|*.jpg;*.png"

                If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                    If OpenFileDialog1.FileName <> "" Then

                        Dim holdwait As FormWait
                        holdwait = New FormWait
                        holdwait.Show()
                        Application.DoEvents()

                        ' Runs an external converter from the program's folder on the chosen
                        ' image with -url, reads its whole output, strips line breaks and spaces,
                        ' and imports the result like a dropped link.
                        Dim p As Process = New Process()
                        Dim pi As ProcessStartInfo = New ProcessStartInfo(Path.Combine(My.Application.Info.DirectoryPath, "image2mode7.exe"), "-i """ & OpenFileDialog1.FileName & """ -url")
                        pi.UseShellExecute = False
                        pi.RedirectStandardOutput = True
                        pi.CreateNoWindow = True
                        p.StartInfo = pi
                        p.Start()
                        Dim opString As String

                        Using reader As StreamReader = p.StandardOutput
                            opString = reader.ReadToEnd
                        End Using

                        opString = opString.Replace(vbLf, "")
                        opString = opString.Replace(vbCr, "")
                        opString = opString.Replace(" ", "")

                        importEditTF(opString)
                        holdwait.Hide()

                        OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(OpenFileDialog1.FileName)
                        SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(OpenFileDialog1.FileName)

                    End If
                End If

                enableTimers()

            Case ID_FILE_IMPORTWEBCAMIMAGES

                disableTimers()
                FormWebcam.ShowDialog()
                FormWebcam.Close()
                enableTimers()

            Case ID_FILE_EXPORTTOEDITTF

                encodeEditTF()

            Case ID_FILE_EXPORTTOIMAGE

                disableTimers()
                SaveFileDialog1.Filter = "Bitmap Files (*)|*.bmp;*.gif;*.jpg"

                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

                    ' A .gif name gets the two-frame blink animation; other names get a single
                    ' bitmap of the page.
                    If LCase(Microsoft.VisualBasic.Right(SaveFileDialog1.FileName, 4)) = ".gif" Then

                        saveAsAnimatedBlink(SaveFileDialog1.FileName)

                    Else

                        Dim p = renderer.generateBitmap(row, 16, charSet, False, True, True, False, allowBlack, False, Nothing)
                        p.Save(SaveFileDialog1.FileName)
                        p.Dispose()

                        OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveFileDialog1.FileName)
                        SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveFileDialog1.FileName)

                    End If

                End If
                enableTimers()

            Case ID_FILE_EXPORTTOFTP

                ' Refused until the page has a file name and no unsaved changes.
                If m_FileName Is Nothing Or m_DataDirty = True Then
                    MessageBox.Show("Please save the current file first", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                disableTimers()

                FormFTP.ShowDialog()
                FormFTP.Dispose()

                enableTimers()

            Case ID_FILE_PRINTPREVIEW

                disableTimers()
                ' Preview and Print each set their own controller, which the other leaves behind.
                PrintDocument1.PrintController = New System.Drawing.Printing.PreviewPrintController
                PrintPreviewDialog1.Document = PrintDocument1
                PrintPreviewDialog1.ShowDialog()
                enableTimers()

            Case ID_EDIT_REDO

                doRedo()

            Case ID_EDIT_DELETE

                ' Without a selection the character at the cursor is removed and the row padded
                ' with a space; with one, the selected cells are blanked.
                If textStartSelectionX = -1 Then
                    row(cursorY) = row(cursorY).Remove(cursorX, 1) & " "
                Else
                    For rowCount As Integer = textStartSelectionY To textEndSelectionY
                        For colCount As Integer = textStartSelectionX + 1 To textEndSelectionX + 1
                            Mid(row(rowCount), colCount, 1) = " "
                        Next
                    Next
                    clearSelection()
                End If
                updateUndoBufferAfterOperation()
                updateCursorPosition()
                drawPage()

            Case ID_EDIT_SELECTALL

                doSelectAll()

            Case ID_EDIT_FASTEXTFLOF

                disableTimers()

                Dim returnValue As DialogResult = FormFastext.ShowDialog()
                FormFastext.Dispose()

                enableTimers()

                If returnValue = DialogResult.OK Then
                    ' The dialog's text replaces row 23 as a whole.
                    row(23) = fastextDialogReturns.line
                    drawPage()
                    updateUndoBufferAfterOperation()
                End If

            Case ID_EDIT_REMOVECONTROLCODES

                ' Replaces every control code in the selection with a space; without a selection
                ' it does nothing.
                If textStartSelectionX = -1 Then Exit Sub
                For i As Integer = textStartSelectionY To textEndSelectionY
                    For j As Integer = textStartSelectionX + 1 To textEndSelectionX + 1
                        If (Mid(row(i), j, 1) < " ") Then
                            Mid(row(i), j, 1) = " "
                        End If
                    Next
                Next
                updateUndoBufferAfterOperation()
                drawPage()

            Case ID_SUBPAGES_INSERT

                SubPagesInsert(Nothing, Nothing)

            Case ID_SUBPAGES_DELETE

                SubPagesDelete(Nothing, Nothing)

            Case ID_VIEW_HIDDENTEXT

                showHiddenInfo = Not showHiddenInfo
                drawPage()

            Case ID_VIEW_BOXEDTEXT

                showBox = Not showBox
                drawPage()

            Case ID_VIEW_CONTROLCODES

                showControlCodes = Not showControlCodes
                drawPage()

            Case ID_VIEW_SCANLINES

                showScanlines = Not showScanlines
                ' Scanlines only change the overlay's visibility.
                PictureBox3.Visible = showScanlines
                drawPage()

            Case ID_VIEW_ALLOWBLACKFLOF

                allowBlack = Not allowBlack
                drawPage()

            Case ID_VIEW_GRIDLINES

                showGrid = Not showGrid
                drawPage()

            Case ID_VIEW_PREVIEW

                disableTimers()
                FormPreview.ShowDialog()
                FormPreview.Close()
                enableTimers()

            Case ID_HELP_ABOUT

                disableTimers()
                AboutBox1.ShowDialog()
                AboutBox1.Close()
                enableTimers()

            Case ID_HELP_VIEWHELP

                Help.ShowHelp(ParentForm, Application.StartupPath & "\tt-edit.chm", HelpNavigator.TableOfContents, "")

            Case ID_SUBPAGES_PROPERTIES

                SubPagesProperties(Nothing, Nothing)

            Case ID_SUBPAGES_PREVIOUS

                ' Moves to the previous subpage when there is one; ID_SUBPAGES_NEXT likewise moves
                ' to the next.
                If CInt(subpageList.currentSelectedItems(0)) - 1 >= 0 Then
                    subpageList.bringFocusTo(CInt(subpageList.currentSelectedItems(0)) - 1)
                End If

            Case ID_SUBPAGES_NEXT

                If CInt(subpageList.currentSelectedItems(0)) + 1 < subpageList.count() Then
                    subpageList.bringFocusTo(CInt(subpageList.currentSelectedItems(0)) + 1)
                End If

            Case ID_SUBPAGES_MOVEUP

                SubPagesMoveUp()

            Case ID_SUBPAGES_MOVEDOWN

                SubPagesMoveDown()

            Case ID_ROW_INSERT

                ' Inserts a blank row at the cursor: rows below move down one and row 24 is lost.
                For j As Integer = 24 To cursorY + 1 Step -1
                    row(j) = row(j - 1)
                Next

                row(cursorY) = Space(40)
                drawPage()
                updateUndoBufferAfterOperation()

            Case ID_ROW_DELETE

                ' Deletes the cursor row: rows below move up one and row 24 becomes blank.
                For j As Integer = cursorY To 23
                    row(j) = row(j + 1)
                Next

                row(24) = Space(40)
                drawPage()
                updateUndoBufferAfterOperation()

            Case ID_ROW_CLEAR

                row(cursorY) = Space(40)
                drawPage()
                updateUndoBufferAfterOperation()

            Case ID_CLEARFROMCURSOR

                Dim i As Integer
                ' Blanks from the cursor column to the end of the row.
                For i = (cursorX + 1) To 40
                    Mid(row(cursorY), i, 1) = " "
                Next
                drawPage()
                updateUndoBufferAfterOperation()

            Case ID_INSERTTEXT_CURRENTSUBPAGE

                ' Writes the subpage counter at the cursor, clipped at column 40. Example: the
                ' third of five subpages writes "(3/5)".
                Dim pageNumber As String = "(" & CInt(subpageList.currentSelectedItems(0)) + 1 & "/" & subpageList.count() & ")"
                For charIndex As Integer = 1 To pageNumber.Length
                    If cursorX + charIndex < 41 Then
                        Mid(row(cursorY), cursorX + charIndex, 1) = Mid(pageNumber, charIndex, 1)
                    End If
                Next
                drawPage()
                updateUndoBufferAfterOperation()

            Case ID_CHANGECASE_UPPERCASE

                changeCase(0)

            Case ID_CHANGECASE_LOWERCASE

                changeCase(1)

            Case ID_CHANGECASE_PROPERCASE

                changeCase(2)

            Case ID_ALIGNTEXT_ALIGNLEFT

                alignText(0)

            Case ID_ALIGNTEXT_CENTER

                alignText(1)

            Case ID_ALIGNTEXT_ALIGNRIGHT

                alignText(2)

            Case ID_MOSAICS_MOVELEFT

                moveMosaics(0)

            Case ID_MOSAICS_MOVEUP

                moveMosaics(1)

            Case ID_MOSAICS_MOVERIGHT

                moveMosaics(2)

            Case ID_MOSAICS_MOVEDOWN

                moveMosaics(3)

            Case ID_MOSAICS_INVERT

                moveMosaics(4)

            Case ID_TT_ALPHABLACK

                ' Each of these commands writes a fixed control code through
                ' setValueAtCursorLocation, so it also honours the selection and insert mode.
                setValueAtCursorLocation(0)

            Case ID_TT_ALPHARED

                setValueAtCursorLocation(1)

            Case ID_TT_ALPHAGREEN

                setValueAtCursorLocation(2)

            Case ID_TT_ALPHAYELLOW

                setValueAtCursorLocation(3)

            Case ID_TT_ALPHABLUE

                setValueAtCursorLocation(4)

            Case ID_TT_ALPHAMAGENTA

                setValueAtCursorLocation(5)

            Case ID_TT_ALPHACYAN

                setValueAtCursorLocation(6)

            Case ID_TT_ALPHAWHITE

                setValueAtCursorLocation(7)

            Case ID_TT_MOSAICSBLACK

                setValueAtCursorLocation(16)

            Case ID_TT_MOSAICSRED

                setValueAtCursorLocation(17)

            Case ID_TT_MOSAICSGREEN

                setValueAtCursorLocation(18)

            Case ID_TT_MOSAICSYELLOW

                setValueAtCursorLocation(19)

            Case ID_TT_MOSAICSBLUE

                setValueAtCursorLocation(20)

            Case ID_TT_MOSAICSMAGENTA

                setValueAtCursorLocation(21)

            Case ID_TT_MOSAICSCYAN

                setValueAtCursorLocation(22)

            Case ID_TT_MOSAICSWHITE

                setValueAtCursorLocation(23)

            Case ID_TT_FLASH

                setValueAtCursorLocation(8)

            Case ID_TT_STEADY

                setValueAtCursorLocation(9)

            Case ID_TT_STARTBOX

                setValueAtCursorLocation(11)

            Case ID_TT_ENDBOX

                setValueAtCursorLocation(10)

            Case ID_TT_NORMALSIZE

                setValueAtCursorLocation(12)

            Case ID_TT_DOUBLEHEIGHT

                setValueAtCursorLocation(13)

            Case ID_TT_CONCEAL

                setValueAtCursorLocation(24)

            Case ID_TT_CONTIGUOUSMOSAICGRAPHICS

                setValueAtCursorLocation(25)

            Case ID_TT_SEPARATEDMOSAICGRAPHICS

                setValueAtCursorLocation(26)

            Case ID_TT_BLACKBACKGROUND

                setValueAtCursorLocation(28)

            Case ID_TT_NEWBACKGROUND

                setValueAtCursorLocation(29)

            Case ID_TT_HOLDMOSAICS

                setValueAtCursorLocation(30)

            Case ID_TT_RELEASEMOSAICS

                setValueAtCursorLocation(31)

            Case ID_DRAW_PIXEL

                drawPixels()

            Case ID_DRAW_LINE

                drawLine()

            Case ID_DRAW_RECTANGLE

                drawRectangle()

            Case ID_DRAW_CIRCLE

                drawCircle()

            Case ID_DRAW_FILLAREA

                drawFill()

            Case ID_DRAW_PIXELMORE

                drawpixelsmore()

            Case ID_DRAW_LINEMORE

                drawLinemore()

            Case ID_DRAW_RECTANGLEMORE

                drawRectanglemore()

            Case ID_DRAW_CIRCLEMORE

                drawCirclemore()

            Case ID_DRAW_TEXTMORE

                drawText()

            Case ID_DRAW_FILLAREAMORE

                drawFillmore()

            Case ID_FILE_EXIT

                Me.Close()

            Case ID_FILES_EXPORTTOANIMATEDGIF

                disableTimers()
                ' A save dialog with an extra edit box for the delay between frames, defaulting to
                ' 100; a non-numeric entry saves nothing.
                SaveANIGIFDialog1 = New IISaveFileDialog()
                With SaveANIGIFDialog1
                    .Filter = "GIF Files (*)|*.gif"
                    .DefaultExt = "gif"
                    .InitialFolder = SaveFileDialog1.InitialDirectory
                    .StartVisualGroup(1302, "")
                    .AddText(1303, "Ms between frames:")
                    .AddEditBox(1304, "100")
                    .EndVisualGroup()
                End With

                If SaveANIGIFDialog1.ShowDialog(Me) = DialogResult.OK Then
                    OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveANIGIFDialog1.File)
                    SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(SaveANIGIFDialog1.File)
                    If IsNumeric(SaveANIGIFDialog1(0)) Then
                        saveToAnimatedGif(SaveANIGIFDialog1.File, CInt(SaveANIGIFDialog1(0)))
                    End If
                End If
                SaveANIGIFDialog1.Dispose()
                enableTimers()

            Case XTP_ID_FILE_MRU

                If DataSafe() = True Then
                    ' The recent-file entry carries the path in its Parameter.
                    loadData(e.control.Parameter)
                End If

            Case ID_FILE_NEW

                If DataSafe() = False Then

                    Exit Sub

                Else

                    disableTimers()

                    Dim returnValue As DialogResult = FormNew.ShowDialog()
                    FormNew.Dispose()

                    enableTimers()

                    If returnValue = DialogResult.OK Then

                        ' Rows are blanked and importEditTF decodes the dialog's string into them
                        ' before the subpage list is rebuilt from them, so the new subpage, and
                        ' the undo history that selecting it starts, begin with the template.
                        clearScreen()
                        importEditTF(newDialogReturns.edittf)

                        clearAndAddEmptyPage()

                        ' importEditTF marked the page dirty; the flags are reset so the new page
                        ' starts unnamed but unchanged.
                        m_FileName = Nothing
                        Me.Text = "tt-edit []"
                        m_DataDirty = False
                        saveEnabled = False
                        saveAsEnabled = False

                    End If

                End If

            Case ID_FILE_OPEN

                If DataSafe() = False Then

                    Exit Sub

                Else
                    disableTimers()

                    OpenFileDialog1.Title = "Open a Teletext File"

                    OpenFileDialog1.FileName = "*.tti;*.ttix"
                    OpenFileDialog1.Filter = "Teletext Files|*.tti;*.ttix"

                    If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                        loadData(OpenFileDialog1.FileName)

                        OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(OpenFileDialog1.FileName)
                        SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(OpenFileDialog1.FileName)

                    End If

                    enableTimers()

                End If

            Case ID_FILE_SAVE

                ' Without a file name Save works like Save As, suggesting the last opened name.
                If m_FileName Is Nothing Then
                    SaveDataAs()
                    Exit Sub
                End If
                SaveData(m_FileName)

            Case ID_FILE_SAVE_AS

                SaveDataAs()

            Case ID_FILE_PRINT

                disableTimers()
                PrintDocument1.PrintController = New System.Drawing.Printing.StandardPrintController
                PrintDialog1.Document = PrintDocument1
                If PrintDialog1.ShowDialog() = DialogResult.OK Then PrintDocument1.Print()
                enableTimers()

            Case ID_EDIT_COPY

                doCopy()

            Case ID_EDIT_CUT

                doCut()

            Case ID_EDIT_PASTE

                doPaste()

            Case ID_EDIT_UNDO

                doUndo()

        End Select

    End Sub

    ''' <summary>
    ''' Called by the command bars to refresh each control: undo and redo follow their flags, view
    ''' toggles and the active tool show as checked, and the change case, align, remove control
    ''' codes and mosaics commands need a selection.
    ''' </summary>
    Private Sub CommandBars_UpdateEvent(ByVal sender As Object, ByVal e As AxXtremeCommandBars._DCommandBarsEvents_UpdateEvent) Handles CommandBars.UpdateEvent

        Select Case e.control.Id


            Case ID_EDIT_REDO

                e.control.Enabled = (redoEnabled)

            Case ID_EDIT_UNDO

                e.control.Enabled = (undoEnabled)

            Case ID_VIEW_ALLOWBLACKFLOF

                e.control.Checked = allowBlack

            Case ID_VIEW_BOXEDTEXT

                e.control.Checked = showBox

            Case ID_VIEW_CONTROLCODES

                e.control.Checked = showControlCodes

            Case ID_VIEW_GRIDLINES

                e.control.Checked = showGrid

            Case ID_VIEW_HIDDENTEXT

                e.control.Checked = showHiddenInfo

            Case ID_VIEW_SCANLINES

                e.control.Checked = showScanlines

            Case ID_EDIT_CHANGECASE, ID_EDIT_ALIGNTEXT, ID_EDIT_REMOVECONTROLCODES, ID_EDIT_MOSAICS

                e.control.Enabled = (textStartSelectionX <> -1)

            Case ID_DRAW_PIXEL

                e.control.Checked = (drawType = "pixel")

            Case ID_DRAW_PIXELMORE

                e.control.Checked = (drawType = "pixelmore")

            Case ID_DRAW_LINE

                e.control.Checked = (drawType = "line")

            Case ID_DRAW_LINEMORE

                e.control.Checked = (drawType = "linemore")

            Case ID_DRAW_CIRCLE

                e.control.Checked = (drawType = "circle")

            Case ID_DRAW_CIRCLEMORE

                e.control.Checked = (drawType = "circlemore")

            Case ID_DRAW_RECTANGLE

                e.control.Checked = (drawType = "rectangle")

            Case ID_DRAW_RECTANGLEMORE

                e.control.Checked = (drawType = "rectanglemore")

            Case ID_DRAW_FILLAREA

                e.control.Checked = (drawType = "fill")

            Case ID_DRAW_FILLAREAMORE

                e.control.Checked = (drawType = "fillmore")

            Case ID_DRAW_TEXTMORE

                e.control.Checked = (drawType = "text")

        End Select

    End Sub

    ''' <summary>
    ''' line replaces row 23 when the fastext dialog returns OK.
    ''' </summary>
    Public Structure fastextDialogReturned
        Public line As String
    End Structure

    ''' <summary>
    ''' Read by the text tool in draw2 for the GDI font and the string to draw.
    ''' </summary>
    Public Structure fontDialogReturned
        Public text As String
        Public size As Integer
        Public chbBold As Boolean
        Public chbItalic As Boolean
        Public chbUnderline As Boolean
        Public selectedFontFamily As String
    End Structure

    ''' <summary>
    ''' drawThickness is the pen width (0 keeps the default solid 1-pixel pen), drawBrushBinary the
    ''' 0/1 dash string for binaryToBrushArray, and drawAnimated with a nonzero thickness repeats
    ''' the stroke on other subpages at mouse-up.
    ''' </summary>
    Public Structure lineDialogReturned
        Public drawThickness As Integer
        Public drawAnimated As Boolean
        Public drawBrushBinary As String
    End Structure

    ''' <summary>
    ''' Passed to importEditTF when the New dialog returns OK.
    ''' </summary>
    Public Structure newDialogReturned
        Public edittf As String
    End Structure

    ''' <summary>
    ''' One subpage: the TTI header fields and its 25 rows. PN, CT, DE, FL and PS are written back
    ''' as stored; PS is also read as hex for header visibility and charset.
    ''' </summary>
    Public Structure pageProperties
        Public DE As String
        Public CT As String
        Public PN As String
        Public PS As String
        Public FL As String
        Public row() As String
    End Structure

    ''' <summary>
    ''' bitsBrush holds the eight rows of the fill pattern, thickness the side of the square pixel
    ''' brush, and patternArray an 81×73 mask saying which canvas pixels the pixel brush may set.
    ''' </summary>
    Public Structure patternDialogReturned
        Public bitsBrush() As Integer
        Public thickness As Integer
        Public patternArray(,) As Boolean
    End Structure

    ''' <summary>
    ''' Carries a subpage's properties into the properties dialog and back.
    ''' </summary>
    Public Structure propertiesDialogReturned
        Public pp As pageProperties
    End Structure
End Class
