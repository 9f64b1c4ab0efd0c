''' <summary>
''' Help > About: the program's name, version and description, taken from the assembly.
''' </summary>
Public Class AboutBox1

    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "About " & My.Application.Info.ProductName
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = "Version " & My.Application.Info.Version.ToString()
        LabelDescription.Text = My.Application.Info.Description
    End Sub

End Class
