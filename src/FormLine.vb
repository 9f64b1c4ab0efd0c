''' <summary>
''' Settings for Draw > Line…, Rectangle… and Circle…: pen thickness, a dash pattern typed as 0
''' and 1 digits (runs of 1 are dashes, runs of 0 gaps, as binaryToBrushArray reads them) and
''' whether the stroke is repeated over the subpages. OK leaves them in FormMain.lineDialogReturns.
''' </summary>
Public Class FormLine

    Private Sub FormLine_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The previous settings are shown; 0 (never set) shows as the default width 1.
        NumericUpDownThickness.Value = Math.Min(NumericUpDownThickness.Maximum, Math.Max(1, FormMain.lineDialogReturns.drawThickness))
        TextBoxPattern.Text = FormMain.lineDialogReturns.drawBrushBinary
        CheckBoxAnimated.Checked = FormMain.lineDialogReturns.drawAnimated
    End Sub

    ''' <summary>
    ''' A pattern may hold only 0 and 1 and must start with a dash; an empty one draws solid.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If TextBoxPattern.Text.Trim("01".ToCharArray()) <> "" OrElse TextBoxPattern.Text.StartsWith("0") Then
            MessageBox.Show(Me, "The pattern is made of 0 and 1 digits and starts with 1, e.g. 1100.", Text)
            Exit Sub
        End If
        FormMain.lineDialogReturns.drawThickness = CInt(NumericUpDownThickness.Value)
        FormMain.lineDialogReturns.drawBrushBinary = TextBoxPattern.Text
        FormMain.lineDialogReturns.drawAnimated = CheckBoxAnimated.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
