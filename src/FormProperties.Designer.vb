<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxPN = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxCT = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxDE = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxFL = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxPS = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Page number (PN)"
        '
        'TextBoxPN
        '
        Me.TextBoxPN.Location = New System.Drawing.Point(140, 14)
        Me.TextBoxPN.MaxLength = 3
        Me.TextBoxPN.Name = "TextBoxPN"
        Me.TextBoxPN.Size = New System.Drawing.Size(60, 20)
        Me.TextBoxPN.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Cycle time (CT)"
        '
        'TextBoxCT
        '
        Me.TextBoxCT.Location = New System.Drawing.Point(140, 44)
        Me.TextBoxCT.Name = "TextBoxCT"
        Me.TextBoxCT.Size = New System.Drawing.Size(60, 20)
        Me.TextBoxCT.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Description (DE)"
        '
        'TextBoxDE
        '
        Me.TextBoxDE.Location = New System.Drawing.Point(140, 74)
        Me.TextBoxDE.Name = "TextBoxDE"
        Me.TextBoxDE.Size = New System.Drawing.Size(220, 20)
        Me.TextBoxDE.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Fastext links (FL)"
        '
        'TextBoxFL
        '
        Me.TextBoxFL.Location = New System.Drawing.Point(140, 104)
        Me.TextBoxFL.Name = "TextBoxFL"
        Me.TextBoxFL.Size = New System.Drawing.Size(220, 20)
        Me.TextBoxFL.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 137)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Page status (PS)"
        '
        'TextBoxPS
        '
        Me.TextBoxPS.Location = New System.Drawing.Point(140, 134)
        Me.TextBoxPS.MaxLength = 4
        Me.TextBoxPS.Name = "TextBoxPS"
        Me.TextBoxPS.Size = New System.Drawing.Size(60, 20)
        Me.TextBoxPS.TabIndex = 4
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(194, 172)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(80, 24)
        Me.ButtonOK.TabIndex = 5
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(280, 172)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 24)
        Me.ButtonCancel.TabIndex = 6
        Me.ButtonCancel.Text = "Cancel"
        '
        'FormProperties
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(374, 210)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxPN)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxCT)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBoxDE)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxFL)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxPS)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Subpage Properties"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPN As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxCT As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDE As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxFL As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPS As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
