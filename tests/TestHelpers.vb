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
    Private ReadOnly dialogHandlers As New List(Of KeyValuePair(Of Type, Action(Of Form)))

    Private Sub startUi()
        If uiControl IsNot Nothing Then Exit Sub
        ' The program runs from its own folder, where Import image finds image2mode7.exe.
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
    ''' Hands each open form that a registered handler waits for to that handler, once.
    ''' </summary>
    Private Sub watchDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim match = dialogHandlers.FirstOrDefault(Function(h) h.Key.IsInstanceOfType(f) AndAlso f.Visible)
            If match.Value IsNot Nothing Then
                dialogHandlers.Remove(match)
                Try
                    match.Value.Invoke(f)
                Catch ex As Exception
                    ' A failing handler closes its dialog, so the command it blocks can end.
                    loopFailure = ex
                    f.Close()
                End Try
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
        Ui(Sub() dialogHandlers.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) handler(CType(f, T)))))
    End Sub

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
