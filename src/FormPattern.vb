''' <summary>
''' Settings for Draw > Pixel… and Fill…: an 8×8 pattern typed as eight rows of eight 0 and 1
''' digits (1 sets a pixel) and the side of the square pixel brush. OK leaves the pattern rows in
''' FormMain.patternDialogReturns.bitsBrush, the size in thickness and the pattern tiled over the
''' canvas in patternArray. FormMain sets thickness to -1 before Fill…, where no size applies, and
''' the size box is then disabled.
''' </summary>
Public Class FormPattern

    Private Sub FormPattern_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Until the first pattern is chosen bitsBrush is Nothing, shown as all pixels set.
        Dim bits() As Integer = FormMain.patternDialogReturns.bitsBrush
        Dim lines(7) As String
        For i = 0 To 7
            lines(i) = Convert.ToString(If(bits Is Nothing, 255, bits(i)), 2).PadLeft(8, "0"c)
        Next
        TextBoxPattern.Lines = lines
        NumericUpDownSize.Enabled = (FormMain.patternDialogReturns.thickness <> -1)
        NumericUpDownSize.Value = Math.Min(NumericUpDownSize.Maximum, Math.Max(1, FormMain.patternDialogReturns.thickness))
    End Sub

    ''' <summary>
    ''' Row i of the pattern becomes bitsBrush(i) with its first digit as bit 7; missing rows and
    ''' digits are 0. The brush may set canvas pixel (x, y) when bit 7 - x Mod 8 of row y Mod 8 is
    ''' set. Example: rows 10101010 and 01010101 repeated give a chequerboard.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim lines() As String = TextBoxPattern.Lines
        Dim bits(7) As Integer
        For i = 0 To Math.Min(7, lines.Length - 1)
            For j = 0 To Math.Min(7, lines(i).Length - 1)
                If lines(i).Chars(j) = "1"c Then bits(i) = bits(i) Or (128 >> j)
            Next
        Next

        Dim patArray(80, 72) As Boolean
        For x = 0 To 80
            For y = 0 To 72
                patArray(x, y) = (bits(y Mod 8) And (128 >> (x Mod 8))) <> 0
            Next
        Next

        FormMain.patternDialogReturns.bitsBrush = bits
        FormMain.patternDialogReturns.patternArray = patArray
        FormMain.patternDialogReturns.thickness = CInt(NumericUpDownSize.Value)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
