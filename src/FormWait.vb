Public Class FormWait

    ''' <summary>
    ''' Shows the bar as complete while the wait dialog is closing.
    ''' </summary>
    Private Sub FormWait_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ProgressBar1.Value = 100
    End Sub

End Class
