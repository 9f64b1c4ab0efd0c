Imports System.IO
Imports System.Net

''' <summary>
''' Imports pictures from a network webcam: each press of Take picture fetches the still picture
''' at the address as it is now, converts it with image2mode7 as Import image does, and appends it
''' to FormMain as a new subpage after the last one.
''' </summary>
Public Class FormWebcam

    Private Sub FormWebcam_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.AcceptButton = Button1
        Me.CancelButton = Button2
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' An address that cannot be fetched, or whose content the converter cannot read as a picture,
    ''' shows an error and adds nothing. Otherwise an empty subpage is appended (which selects it)
    ''' and FormMain.importEditTF decodes the converter's link into it.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        Dim picture As String = Path.GetTempFileName()

        Try
            Using client As New WebClient
                client.DownloadFile(TextBox1.Text, picture)
            End Using
        Catch ex As Exception
            File.Delete(picture)
            MessageBox.Show("Cannot fetch the picture: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' The converter runs from the current directory, as Import image runs it.
        Dim pi As ProcessStartInfo = New ProcessStartInfo(System.Environment.CurrentDirectory & "\image2mode7.exe", "-i """ & picture & """ -url")
        pi.UseShellExecute = False
        pi.RedirectStandardOutput = True
        pi.CreateNoWindow = True
        Dim opString As String

        Using p As Process = Process.Start(pi)
            opString = p.StandardOutput.ReadToEnd
            p.WaitForExit()
        End Using

        File.Delete(picture)

        opString = opString.Replace(vbLf, "").Replace(vbCr, "").Replace(" ", "")

        If opString.IndexOf("edit.tf/#") = -1 Then
            MessageBox.Show("The address did not give a JPEG or PNG picture", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim blankRows(24) As String

        For i As Integer = 0 To 24
            blankRows(i) = Space(40)
        Next

        FormMain.addT42page(blankRows)
        FormMain.importEditTF(opString)

    End Sub

End Class
