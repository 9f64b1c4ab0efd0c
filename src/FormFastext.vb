''' <summary>
''' Builds a 40-character row from up to four colour-tagged labels and leaves it in
''' FormMain.fastextDialogReturns.line before closing. Each non-empty label gets a control character
''' prefix of 1, 2, 3 or 6, the same indices Load uses to colour the captions. Empty boxes are
''' skipped and the remaining labels are packed left to right.
''' </summary>
Public Class FormFastext

    Private Sub FormFastext_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Button1.DialogResult = Windows.Forms.DialogResult.OK
        Me.AcceptButton = Button1
        Me.CancelButton = Button2
        ' set colour backgrounds
        Dim renderer As New TeletextRenderer
        Label1.BackColor = renderer.teletextColor(1)
        Label2.BackColor = renderer.teletextColor(2)
        Label3.BackColor = renderer.teletextColor(3)
        Label4.BackColor = renderer.teletextColor(6)
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim Line As String
        Dim labels As New List(Of String)
        ' Mid assignment overwrites characters in place, so Line stays 40 long. With no labels it
        ' stays all spaces.
        Line = Space(40)

        If TextBox1.Text <> "" Then labels.Add(ChrW(1) & TextBox1.Text)
        If TextBox2.Text <> "" Then labels.Add(ChrW(2) & TextBox2.Text)
        If TextBox3.Text <> "" Then labels.Add(ChrW(3) & TextBox3.Text)
        If TextBox4.Text <> "" Then labels.Add(ChrW(6) & TextBox4.Text)
        Dim ListCount = labels.Count

        Select Case ListCount
            Case 1
                Mid(Line, 1, Len(labels(0))) = labels(0)
            Case 2
                Mid(Line, 1, Len(labels(0))) = labels(0)
                Mid(Line, 41 - Len(labels(1)), Len(labels(1))) = labels(1)
            Case 3
                Mid(Line, 1, Len(labels(0))) = labels(0)
                Mid(Line, 41 - Len(labels(2)), Len(labels(2))) = labels(2)
                Dim l2 As Integer = 41 - Len(labels(0)) - Len(labels(2))
                ' With prefixed lengths 6, 5 and 6, the first label fills 1–6 and the last fills
                ' 35–40. Then l2 = 29, and the middle label starts at CInt(6 + 14.5 - 2.5) = 18. A
                ' middle label too long for the gap starts at 1 at the earliest.
                Mid(Line, Math.Max(1, CInt(Len(labels(0)) + l2 / 2 - Len(labels(1)) / 2)), Len(labels(1))) = labels(1)
            Case 4
                Mid(Line, 1, Len(labels(0))) = labels(0)
                Mid(Line, 41 - Len(labels(3)), Len(labels(3))) = labels(3)
                Dim l2 As Integer = 41 - Len(labels(0)) - Len(labels(3))
                Mid(Line, Math.Max(1, CInt(Len(labels(0)) + l2 / 3 - Len(labels(1)) / 2)), Len(labels(1))) = labels(1)
                Mid(Line, Math.Max(1, CInt(41 - Len(labels(3)) - l2 / 3 - Len(labels(2)) / 2)), Len(labels(2))) = labels(2)
        End Select

        FormMain.fastextDialogReturns.line = Line
        Me.Close()

    End Sub
End Class
