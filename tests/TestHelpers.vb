Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs every test's form work on one UI thread with a message loop, as the program does, and
''' reaches FormMain's default instance, its commands and its private members.
''' </summary>
Module TestHelpers

    Private uiControl As Control
    ''' <summary>
    ''' An exception that the message loop caught; without a handler it would show a modal dialog.
    ''' </summary>
    Private loopFailure As Exception
    Private ReadOnly dialogHandlers As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))

    Private Sub startUi()
        If uiControl IsNot Nothing Then Exit Sub
        ' The program runs from its own folder, as its start command has it.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                AddHandler Application.ThreadException, Sub(s, e) loopFailure = e.Exception
                                uiControl = New Control()
                                uiControl.CreateControl()
                                Dim watch As New Windows.Forms.Timer With {.Interval = 50}
                                AddHandler watch.Tick, AddressOf watchDialogs
                                watch.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Hands each open form that a registered handler waits for to that handler, once. The
    ''' handler runs from the message loop rather than inside this tick, so a dialog that it opens
    ''' in turn is watched too.
    ''' </summary>
    Private Sub watchDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim match = dialogHandlers.FirstOrDefault(Function(h) f.Visible AndAlso h.Key(f))
            If match.Value IsNot Nothing Then
                dialogHandlers.Remove(match)
                uiControl.BeginInvoke(Sub()
                                          Try
                                              match.Value.Invoke(f)
                                          Catch ex As Exception
                                              ' A failing handler closes its dialog, so the command it blocks can end.
                                              loopFailure = ex
                                              f.Close()
                                          End Try
                                      End Sub)
            End If
        Next
    End Sub

    Sub Ui(action As Action)
        startUi()
        If Not uiControl.InvokeRequired Then
            action()
            Exit Sub
        End If
        Dim failure As Exception = Nothing
        loopFailure = Nothing
        Dim done = uiControl.BeginInvoke(Sub()
                                             Try
                                                 action()
                                             Catch ex As Exception
                                                 failure = ex
                                             End Try
                                         End Sub)
        If Not done.AsyncWaitHandle.WaitOne(60000) Then Throw New TimeoutException("the UI thread is still busy (a dialog left open?) " & loopFailure?.ToString())
        If failure Is Nothing Then failure = loopFailure
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    Function Ui(Of T)(f As Func(Of T)) As T
        Dim result As T
        Ui(Sub() result = f())
        Return result
    End Function

    Function Editor() As FormMain
        Return Ui(Function()
                      Dim f = Global.teletexteditor.My.Forms.FormMain
                      If Not f.Visible Then f.Show()
                      Return f
                  End Function)
    End Function

    Function NewEditor() As FormMain
        Ui(Sub()
               Dim f = Global.teletexteditor.My.Forms.FormMain
               SetField(f, "m_DataDirty", False)
               f.Close()
               Global.teletexteditor.My.Forms.FormMain = Nothing
           End Sub)
        Return Editor()
    End Function

    Sub Exec(id As Integer)
        Dim f = Editor()
        Ui(Sub() f.CommandBars.DesignerControls.Find(, id).Execute())
    End Sub

    Sub OnDialog(Of T As Form)(handler As Action(Of T))
        OnForm(Function(f) TypeOf f Is T, Sub(f) handler(CType(f, T)))
    End Sub

    ''' <summary>
    ''' The same for a form that only a test of its own can tell, such as Mono's private file
    ''' dialog and message box forms (by type name or caption).
    ''' </summary>
    Sub OnForm(match As Func(Of Form, Boolean), handler As Action(Of Form))
        Ui(Sub() dialogHandlers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(match, handler)))
    End Sub

    ''' <summary>
    ''' Answers the next save dialog of the editor's SaveFileDialog1: the name is typed in and
    ''' saved, or with Nothing the dialog is closed. Mono's dialog form is a private DialogForm, and
    ''' FileDialog keeps its name box and Save button in private fields.
    ''' </summary>
    Sub OnSaveDialog(ed As FormMain, name As String)
        Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(ed.SaveFileDialog1)
        OnForm(Function(d) d.GetType().Name = "DialogForm",
               Sub(d)
                   If name Is Nothing Then
                       d.Close()
                   Else
                       CType(field("fileNameComboBox"), ComboBox).Text = name
                       CType(field("openSaveButton"), Button).PerformClick()
                   End If
               End Sub)
    End Sub

    ''' <summary>
    ''' A port of 127.0.0.1 that nothing listens on at the moment.
    ''' </summary>
    Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Starts a local server program whose arguments take the port as {0}, and returns once it
    ''' accepts connections (at most 10 seconds).
    ''' </summary>
    Function StartServer(program As String, arguments As String, ByRef port As Integer) As Process
        port = FreePort()
        Dim server = Process.Start(New ProcessStartInfo(program, String.Format(arguments, port)) With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Return server
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        server.Kill()
        Throw New TimeoutException(program & " did not start")
    End Function

    Private Const anyMember As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function CallPrivate(obj As Object, name As String, ParamArray args() As Object) As Object
        Return Ui(Function() obj.GetType().GetMethod(name, anyMember).Invoke(obj, args))
    End Function

    Function GetField(obj As Object, name As String) As Object
        Return obj.GetType().GetField(name, anyMember).GetValue(obj)
    End Function

    Sub SetField(obj As Object, name As String, value As Object)
        obj.GetType().GetField(name, anyMember).SetValue(obj, value)
    End Sub

End Module
