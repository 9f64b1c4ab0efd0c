' Tests for image and webcam import and for the T42 chooser, each with its own temporary folder.
' The constructor draws disc.png into that folder. The webcam tests serve the same folder over
' HTTP, and the T42 test writes its file there. Each test registers its form handlers with OnForm
' or OnDialog before Exec, because the command opens its dialogs modally and the message loop
' answers them. Dispose stops the server if one was started and deletes the folder.
Imports System.IO
Imports System.Net

''' <summary>
''' Import image (1026) and Import webcam images (1027, FormWebcam), both through image2mode7 run
''' from the program's folder; a python3 web server on 127.0.0.1 stands in for the camera. Also
''' the T42 import's file chooser (1021).
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds one instance per test, so each test gets a fresh folder and picture.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Only startServer sets this; it stays Nothing otherwise, so Dispose skips the kill.
    ''' </summary>
    Private server As Process

    ''' <summary>
    ''' Writes disc.png, a white disc of diameter 160 centred on a 320 × 240 black picture.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(folder)
        Using picture As New Bitmap(320, 240), g As Graphics = Graphics.FromImage(picture)
            g.Clear(Color.Black)
            ' The bounds (320−160)/2 = 80 and (240−160)/2 = 40 centre the disc.
            g.FillEllipse(Brushes.White, 80, 40, 160, 160)
            picture.Save(Path.Combine(folder, "disc.png"), Imaging.ImageFormat.Png)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If server IsNot Nothing Then
            server.Kill()
            server.WaitForExit()
        End If
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Serves the folder on 127.0.0.1 and returns its base address.
    ''' </summary>
    Private Function startServer() As String
        Dim port As Integer
        ' StartServer puts a free port in place of {0} and returns only once the port accepts
        ' connections.
        server = TestHelpers.StartServer("python3", "-m http.server --bind 127.0.0.1 --directory """ & folder & """ {0}", port)
        Return "http://127.0.0.1:" & port & "/"
    End Function

    <Fact>
    Public Sub ImportImageShowsTheBrightDiscAsMosaics()
        NewEditor()
        ' The caption identifies the dialog; the test types the path into its active control and
        ' presses its accept button.
        OnForm(Function(f) f.Text = "Open an Image File", Sub(dialog)
                                            dialog.ActiveControl.Text = Path.Combine(folder, "disc.png")
                                            CType(dialog.AcceptButton, Button).PerformClick()
                                        End Sub)
        ' Choosing a picture may move the current directory to its folder; the converter still
        ' runs from the program's folder.
        Environment.CurrentDirectory = folder
        Try
            Exec(1026)
        Finally
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        End Try
        Dim row() As String = GetField(Editor(), "row")
        ' Cell 0 keeps the white graphics code that starts the row.
        Assert.Equal(ChrW(23), row(12)(0))
        ' Cell 20 of row 12 is at the page centre, inside the bright disc, so it becomes a full
        ' block.
        Assert.Equal(ChrW(127), row(12)(20))
        ' Cell 3 of the same row and cell 20 of row 2 lie outside the disc and stay spaces.
        Assert.Equal(" "c, row(12)(3))
        Assert.Equal(" "c, row(2)(20))
    End Sub

    <Fact>
    Public Sub TwoPicturesTakenAddTwoSubpagesAfterTheLast()
        Dim editor = NewEditor()
        Dim address As String = startServer() & "disc.png"
        OnDialog(Of FormWebcam)(Sub(webcam)
                                    webcam.TextBox1.Text = address
                                    ' Each click takes one picture from the address; Button2 then
                                    ' closes the form so Exec returns.
                                    webcam.Button1.PerformClick()
                                    webcam.Button1.PerformClick()
                                    webcam.Button2.PerformClick()
                                End Sub)
        Exec(1027)
        ' 3 pages means the original page plus one subpage per picture, and the original row 12
        ' stays blank.
        Assert.Equal(3, Ui(Function() editor.getPPCount()))
        Assert.Equal(Space(40), Ui(Function() editor.getPP(0)).row(12))
        Assert.Equal(ChrW(127), Ui(Function() editor.getPP(1)).row(12)(20))
        Assert.Equal(ChrW(127), Ui(Function() editor.getPP(2)).row(12)(20))
    End Sub

    <Fact>
    Public Sub AnAddressWithNothingBehindItShowsAnErrorAndAddsNothing()
        Dim editor = NewEditor()
        Dim caption As String = Nothing
        OnForm(Function(f) f.Text = "Error", Sub(box)
                               caption = box.Text
                               box.Close()
                           End Sub)
        OnDialog(Of FormWebcam)(Sub(webcam)
                                    ' FreePort returns a port nothing listens on, so fetching the
                                    ' picture fails.
                                    webcam.TextBox1.Text = "http://127.0.0.1:" & FreePort() & "/disc.png"
                                    webcam.Button1.PerformClick()
                                    webcam.Button2.PerformClick()
                                End Sub)
        Exec(1027)
        Assert.Equal("Error", caption)
        ' The page count stays 1, so the failed fetch added no subpage.
        Assert.Equal(1, Ui(Function() editor.getPPCount()))
    End Sub

    <Fact>
    Public Sub CancellingTheT42ChooserLeavesTheEditorAsItWas()
        Dim editor = NewEditor()
        CallPrivate(editor, "FormMain_KeyPress", editor, New KeyPressEventArgs("A"c))
        ' Closing the chooser without a file is the cancel path.
        OnForm(Function(f) f.Text = "Open Teletext Stream File(s)", Sub(f) f.Close())
        Exec(1021)
        ' The "A" typed before the import is still at the start of row 1.
        Assert.StartsWith("A", Ui(Function() editor.getPP(0)).row(1))
    End Sub

    <Fact>
    Public Sub AT42FileWithNoPageThatAnotherProgramHoldsOpenGivesAnEmptyList()
        NewEditor()
        Dim t42 = Path.Combine(folder, "empty.t42")
        ' Starting at −1 means a FormT42 handler that never ran fails the assert.
        Dim pages As Integer = -1
        ' The stream stays open with read/write sharing for the whole import, so 1021 reads a file
        ' that another handle holds.
        Using writer As New FileStream(t42, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            OnForm(Function(f) f.Text = "Open Teletext Stream File(s)", Sub(dialog)
                                                                             dialog.ActiveControl.Text = t42
                                                                             CType(dialog.AcceptButton, Button).PerformClick()
                                                                         End Sub)
            ' The chooser's file name becomes the caption once the files are read.
            OnForm(Function(f) TypeOf f Is FormT42 AndAlso f.Text = t42, Sub(f)
                                                                          pages = CType(f, FormT42).ListBox1.Items.Count
                                                                          f.Close()
                                                                      End Sub)
            Exec(1021)
        End Using
        Assert.Equal(0, pages)
    End Sub

End Class
