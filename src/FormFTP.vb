Imports System.IO
Imports System.Net

''' <summary>
''' Sends the saved page file FormMain.m_FileName to an FTP server under its own name. Server
''' (host, optionally host:port), user name, password and remote folder come from the boxes. The
''' result is reported in a message box: a success closes the form with OK, a failure keeps it open
''' so the details can be corrected.
''' </summary>
Public Class FormFTP

    Private Sub FormFTP_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.AcceptButton = Button1
        Me.CancelButton = Button2
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Uploads with FtpWebRequest to ftp://server/folder/name: server "127.0.0.1:2121", folder
    ''' "pages" and the file C:\tt\P100.tti give ftp://127.0.0.1:2121/pages/P100.tti; an empty
    ''' folder puts the file in the login folder. Any failure (no connection, login refused,
    ''' missing folder) is shown as an error with its message.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim fileName As String = FormMain.m_FileName
        Dim folder As String = TextBox4.Text.Trim().Trim("/"c)
        If folder <> "" Then folder = folder & "/"

        Dim status As String
        Try
            Dim request As FtpWebRequest = CType(WebRequest.Create("ftp://" & TextBox1.Text.Trim() & "/" & folder & Path.GetFileName(fileName)), FtpWebRequest)
            request.Method = WebRequestMethods.Ftp.UploadFile
            request.Credentials = New NetworkCredential(TextBox2.Text, TextBox3.Text)

            Dim data As Byte() = File.ReadAllBytes(fileName)
            Using stream As Stream = request.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using

            Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                status = response.StatusDescription.Trim()
            End Using
        Catch ex As Exception
            MessageBox.Show("Upload failed: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        MessageBox.Show("Uploaded " & Path.GetFileName(fileName) & ": " & status, "Export to FTP", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub
End Class
