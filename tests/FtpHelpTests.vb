Imports System.IO
Imports System.Net

''' <summary>
''' File > Export > FTP against a local FTP server (Debian's python3-pyftpdlib) started here, and the
''' help file built beside the program.
''' </summary>
Public Class FtpHelpTests

    ''' <summary>
    ''' Under Mono a message box is a private Form subclass that keeps its text in msgbox_text. The
    ''' next one shown is closed and "caption: text" handed to the handler.
    ''' </summary>
    Private Shared Sub OnMessageBox(handler As Action(Of String))
        OnForm(Function(f) f.GetType().Name = "MessageBoxForm",
               Sub(f)
                   handler(f.Text & ": " & CStr(GetField(f, "msgbox_text")))
                   f.Close()
               End Sub)
    End Sub

    ''' <summary>
    ''' Saves a typed page as P100.tti, starts an FTP server on a free local port whose one user is tt
    ''' with password pw, runs 1030 and uploads to folder "pages" with the password given (Cancel
    ''' after an error). Returns the message shown; arrived tells whether the server holds the
    ''' file's bytes.
    ''' </summary>
    Private Shared Function ExportToFtp(password As String, ByRef arrived As Boolean) As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim root = Path.Combine(dir, "root")
        Directory.CreateDirectory(Path.Combine(root, "pages"))
        Dim port As Integer
        Dim server = StartServer("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p {0} -u tt -P pw -w -d """ & root & """", port)
        Try
            Dim f = NewEditor()
            CallPrivate(f, "FormMain_KeyPress", f, New KeyPressEventArgs("A"c))
            Dim saved = Path.Combine(dir, "P100.tti")
            CallPrivate(f, "SaveData", saved)

            Dim message As String = Nothing
            OnDialog(Of FormFTP)(Sub(ftp)
                                     ftp.TextBox1.Text = "127.0.0.1:" & port
                                     ftp.TextBox2.Text = "tt"
                                     ftp.TextBox3.Text = password
                                     ftp.TextBox4.Text = "pages"
                                     OnMessageBox(Sub(m)
                                                      message = m
                                                      If m.StartsWith("Error") Then ftp.BeginInvoke(New Action(AddressOf ftp.Button2.PerformClick))
                                                  End Sub)
                                     ' Clicked from the message loop, not from inside these handlers, so
                                     ' that the message box Upload opens is watched and Cancel closes.
                                     ftp.BeginInvoke(New Action(AddressOf ftp.Button1.PerformClick))
                                 End Sub)
            Exec(1030)

            Dim target = Path.Combine(root, "pages", "P100.tti")
            arrived = File.Exists(target) AndAlso File.ReadAllBytes(target).SequenceEqual(File.ReadAllBytes(saved))
            Return message
        Finally
            server.Kill()
            server.WaitForExit()
            Directory.Delete(dir, True)
        End Try
    End Function

    <Fact>
    Public Sub ExportToFtpUploadsTheSavedFile()
        Dim arrived As Boolean
        Dim message = ExportToFtp("pw", arrived)
        Assert.StartsWith("Export to FTP: Uploaded P100.tti: 226", message)
        Assert.True(arrived)
    End Sub

    <Fact>
    Public Sub ExportToFtpReportsAWrongPasswordAndAnUnsavedPage()
        Dim arrived As Boolean
        Dim message = ExportToFtp("wrong", arrived)
        Assert.StartsWith("Error: Upload failed", message)
        Assert.Contains("530", message)
        Assert.False(arrived)

        NewEditor()
        OnMessageBox(Sub(m) message = m)
        Exec(1030)
        Assert.Equal("Error: Please save the current file first", message)
    End Sub

    <Fact>
    Public Sub HelpFileBesideTheProgramHoldsThePage()
        Dim chm = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tt-edit.chm"))
        Dim content = System.Text.Encoding.ASCII.GetString(chm)
        Assert.StartsWith("ITSF", content)
        Assert.Contains("/tt-edit.html", content)
        Assert.Contains("tt-edit Help", content)
    End Sub

End Class
