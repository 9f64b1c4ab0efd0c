''' <summary>
''' Settings for Draw > Text…: the text and the font it is drawn in (family, height in canvas
''' pixels, bold, italic, underline). OK leaves them in FormMain.fontDialogReturns, where draw2
''' builds a GDI font from them.
''' </summary>
Public Class FormFont

    Private Sub FormFont_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For Each family As FontFamily In FontFamily.Families
            ComboBoxFont.Items.Add(family.Name)
        Next
        ' The previous settings are shown; before the first use the form's own font family and
        ' the default size are.
        With FormMain.fontDialogReturns
            ComboBoxFont.SelectedItem = If(.selectedFontFamily, Font.FontFamily.Name)
            If ComboBoxFont.SelectedIndex = -1 AndAlso ComboBoxFont.Items.Count > 0 Then ComboBoxFont.SelectedIndex = 0
            TextBoxText.Text = .text
            If .size > 0 Then NumericUpDownSize.Value = .size
            CheckBoxBold.Checked = .chbBold
            CheckBoxItalic.Checked = .chbItalic
            CheckBoxUnderline.Checked = .chbUnderline
        End With
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        With FormMain.fontDialogReturns
            .text = TextBoxText.Text
            .selectedFontFamily = CStr(ComboBoxFont.SelectedItem)
            .size = CInt(NumericUpDownSize.Value)
            .chbBold = CheckBoxBold.Checked
            .chbItalic = CheckBoxItalic.Checked
            .chbUnderline = CheckBoxUnderline.Checked
        End With
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
