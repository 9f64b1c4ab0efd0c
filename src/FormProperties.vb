Imports System.Text.RegularExpressions

''' <summary>
''' Edits the selected subpage's TTI header fields held in FormMain.propertiesDialogReturns.pp:
''' page number (PN), cycle time (CT), description (DE), fastext links (FL) and page status (PS).
''' OK writes them back; the rows are left alone.
''' </summary>
Public Class FormProperties

    Private Sub FormProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With FormMain.propertiesDialogReturns.pp
            TextBoxPN.Text = .PN
            TextBoxCT.Text = .CT
            TextBoxDE.Text = .DE
            TextBoxFL.Text = .FL
            TextBoxPS.Text = .PS
        End With
    End Sub

    ''' <summary>
    ''' PN must be three hexadecimal digits (SaveData appends the subpage number to it) and PS up to
    ''' four, because the editor reads PS as a hexadecimal number; either may be left empty.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        If Not Regex.IsMatch(TextBoxPN.Text, "^([0-9A-Fa-f]{3})?$") OrElse Not Regex.IsMatch(TextBoxPS.Text, "^[0-9A-Fa-f]{0,4}$") Then
            MessageBox.Show(Me, "PN takes three hexadecimal digits (e.g. 100) and PS up to four (e.g. 8000).", Text)
            Exit Sub
        End If
        With FormMain.propertiesDialogReturns
            .pp.PN = TextBoxPN.Text
            .pp.CT = TextBoxCT.Text
            .pp.DE = TextBoxDE.Text
            .pp.FL = TextBoxFL.Text
            .pp.PS = TextBoxPS.Text
        End With
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
