Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Import image (1026) and Import webcam images (1027, FormWebcam), both through image2mode7 run
''' from the program's folder; a python3 web server on 127.0.0.1 stands in for the camera.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private server As Process

    ''' <summary>
    ''' Writes disc.png, a white disc of diameter 160 centred on a 320 × 240 black picture.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(folder)
        Using picture As New Bitmap(320, 240), g As Graphics = Graphics.FromImage(picture)
            g.Clear(Color.Black)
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
    ''' A port nothing listens on at the moment.
    ''' </summary>
    Private Function freePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        freePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Serves the folder on 127.0.0.1 and returns its base address once the server accepts
    ''' connections (at most 10 seconds).
    ''' </summary>
    Private Function startServer() As String
        Dim port As Integer = freePort()
        server = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & port) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardError = True})
        For i As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", port)
                    Return "http://127.0.0.1:" & port & "/"
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("python3 -m http.server did not start")
    End Function

    ''' <summary>
    ''' Runs action on the UI thread once a form with this caption shows, for forms that have no
    ''' public type of their own under Mono (the common file dialog, message boxes).
    ''' </summary>
    Private Sub whenShown(caption As String, action As Action(Of Form))
        Ui(Sub()
               Dim watch As New Timer With {.Interval = 50}
               AddHandler watch.Tick, Sub()
                                          Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Text = caption)
                                          If f IsNot Nothing Then
                                              watch.Dispose()
                                              action(f)
                                          End If
                                      End Sub
               watch.Start()
           End Sub)
    End Sub

    <Fact>
    Public Sub ImportImageShowsTheBrightDiscAsMosaics()
        NewEditor()
        whenShown("Open an Image File", Sub(dialog)
                                            dialog.ActiveControl.Text = Path.Combine(folder, "disc.png")
                                            CType(dialog.AcceptButton, Button).PerformClick()
                                        End Sub)
        Exec(1026)
        Dim row() As String = GetField(Editor(), "row")
        Assert.Equal(ChrW(23), row(12)(0))
        Assert.Equal(ChrW(127), row(12)(20))
        Assert.Equal(" "c, row(12)(3))
        Assert.Equal(" "c, row(2)(20))
    End Sub

    <Fact>
    Public Sub TwoPicturesTakenAddTwoSubpagesAfterTheLast()
        Dim editor = NewEditor()
        Dim address As String = startServer() & "disc.png"
        OnDialog(Of FormWebcam)(Sub(webcam)
                                    webcam.TextBox1.Text = address
                                    webcam.Button1.PerformClick()
                                    webcam.Button1.PerformClick()
                                    webcam.Button2.PerformClick()
                                End Sub)
        Exec(1027)
        Assert.Equal(3, Ui(Function() editor.getPPCount()))
        Assert.Equal(Space(40), Ui(Function() editor.getPP(0)).row(12))
        Assert.Equal(ChrW(127), Ui(Function() editor.getPP(1)).row(12)(20))
        Assert.Equal(ChrW(127), Ui(Function() editor.getPP(2)).row(12)(20))
    End Sub

    <Fact>
    Public Sub AnAddressWithNothingBehindItShowsAnErrorAndAddsNothing()
        Dim editor = NewEditor()
        Dim caption As String = Nothing
        whenShown("Error", Sub(box)
                               caption = box.Text
                               box.Close()
                           End Sub)
        OnDialog(Of FormWebcam)(Sub(webcam)
                                    webcam.TextBox1.Text = "http://127.0.0.1:" & freePort() & "/disc.png"
                                    webcam.Button1.PerformClick()
                                    webcam.Button2.PerformClick()
                                End Sub)
        Exec(1027)
        Assert.Equal("Error", caption)
        Assert.Equal(1, Ui(Function() editor.getPPCount()))
    End Sub

End Class
