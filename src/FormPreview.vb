Imports teletexteditor.TeletextRenderer
''' <summary>
''' Shows the editor's subpages full screen on a black borderless window and moves to the next one
''' each time Timer1 ticks, redrawing through TeletextRenderer. Load picks the largest font size
''' that fits, draws the first subpage, centres it and starts a 333.25 ms blink timer whose
''' four-step cycle drives flashing text. PageUp and PageDown change the subpage interval and show
''' it in Label1 until Timer2 hides it. Escape shows the hidden cursor again, releases the blink
''' timer and closes the window.
''' </summary>
Public Class FormPreview

    ' Used for preview rendering
    Dim renderer As TeletextRenderer
    Private rowHeight As Integer
    Private columnWidth As Integer
    Private currentFontSize As Integer
    ' this timer toggles the status of the blink timer
    Dim blinkTimer As System.Timers.Timer
    ' this variable is toggled by the timer
    Dim blinkStatus As Integer = 0

    Dim interpretCodes As Boolean

    ' dictionary used to store values of hexadecimal numbers following ESCAPE character
    Dim interpretDictionary As New Dictionary(Of String, String)
    ''' <summary>
    ''' DrawPage replaces this with the array the renderer stores in the bitmap's Tag.
    ''' </summary>
    Dim charProps(40, 25) As TeletextRenderer.characterProperties
    Dim charSet As Integer = 0
    Dim allowBlack As Boolean = True
    Dim row(25) As String

    Dim currentSubpage As Integer


    Private Sub FormPreview_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        If e.KeyCode = Keys.Escape Then
            ' The cursor was hidden in Load, so it is shown again before closing.
            System.Windows.Forms.Cursor.Show()
            blinkTimer.Dispose()
            Me.Close()
        End If

        ' The interval drops by 100 ms but never below 100, so 3000 becomes 2900. Turning Timer1
        ' off and on again restarts its count.
        If e.KeyCode = Keys.PageDown Then
            Label1.Visible = True
            Timer2.Enabled = True
            Timer1.Enabled = False
            Timer1.Enabled = True
            Timer1.Interval = Math.Max(100, Timer1.Interval - 100)
            Label1.Text = Timer1.Interval.ToString()
        End If
        If e.KeyCode = Keys.PageUp Then
            Label1.Visible = True
            Timer2.Enabled = True
            ' The interval rises by 100 ms, capped at 3000.
            Timer1.Interval = Math.Min(3000, Timer1.Interval + 100)
            Timer1.Enabled = True
            Label1.Text = Timer1.Interval.ToString()
        End If
    End Sub

    Private Sub FormPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.WindowState = FormWindowState.Maximized

        ' create instance of TeletextRenderer object
        ' set Timer
        ' draw current page according to settings

        ' get first subpage from FormMain:
        Dim pp As FormMain.pageProperties = FormMain.getPP(0)
        row = pp.row
        ' draw page 
        renderer = New TeletextRenderer
        calculateCurrentFontSize()

        ' timer responsible for flashing / blinking
        blinkTimer = New System.Timers.Timer(333.25)
        ' This raises Elapsed on this form's thread, so DrawPage can update the controls.
        blinkTimer.SynchronizingObject = Me
        AddHandler blinkTimer.Elapsed, AddressOf BlinkTimerElapsed
        blinkTimer.Start()

        Timer1.Interval = 3000
        Timer1.Enabled = True
        Timer2.Interval = 2000
        Timer2.Enabled = False
        System.Windows.Forms.Cursor.Hide()
    End Sub

    Private Sub calculateCurrentFontSize()
        ' Calculates current font size and draws a page
        Dim i As Integer
        ' The loop stops at the first size whose 40 by 25 grid exceeds the window, and stepping
        ' back one gives the largest size that fits. If every size fits, i ends one past UBound
        ' and lands on the last size. If size 1 already fails, index 0 is used.
        For i = 1 To UBound(renderer.fontSizes)
            If renderer.fontSizes(i).Width * 40 > Me.Width Or renderer.fontSizes(i).Height * 25 > Me.Height Then Exit For
        Next
        i -= 1
        rowHeight = renderer.fontSizes(i).Height
        columnWidth = renderer.fontSizes(i).Width
        currentFontSize = i
        ' DrawPage sizes PictureBox1 to the bitmap, so it must run before the centring below.
        DrawPage()
        PictureBox1.Left = CInt(Fix(Me.Width / 2 - PictureBox1.Width / 2))
        PictureBox1.Top = CInt(Fix(Me.Height / 2 - PictureBox1.Height / 2))
        Label1.Top = Me.Height - 200
        Label1.Left = Me.Width - 200
    End Sub


    Private Sub DrawPage()
        interpretCodes = True
        Dim b As Bitmap = renderer.generateBitmap(row, currentFontSize, charSet, False, (blinkStatus > 2), False, False, allowBlack, interpretCodes, interpretDictionary)
        charProps = CType(b.Tag, TeletextRenderer.characterProperties(,))
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = b
        PictureBox1.Width = b.Width
        PictureBox1.Height = b.Height
    End Sub

    Public Sub BlinkTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' blinkStatus counts 0, 1, 2, 3 and the page is redrawn only at 3 (flag true) and 0 (flag
        ' false). Flashing cells therefore show their flash state for one 333.25 ms step in every
        ' four.
        blinkStatus += 1
        If blinkStatus = 4 Then blinkStatus = 0
        If blinkStatus = 0 Or blinkStatus = 3 Then DrawPage()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Show next subpage

        currentSubpage += 1
        If currentSubpage = FormMain.getPPCount() Then currentSubpage = 0

        Dim pp As FormMain.pageProperties = FormMain.getPP(currentSubpage)
        row = pp.row

        DrawPage()

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' This runs 2 s after the last PageUp or PageDown.
        Label1.Visible = False
        Timer2.Enabled = False
    End Sub
End Class
