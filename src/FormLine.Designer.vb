<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLine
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
        Me.NumericUpDownThickness = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxPattern = New System.Windows.Forms.TextBox()
        Me.CheckBoxAnimated = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.NumericUpDownThickness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Thickness"
        '
        'NumericUpDownThickness
        '
        Me.NumericUpDownThickness.Location = New System.Drawing.Point(120, 15)
        Me.NumericUpDownThickness.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumericUpDownThickness.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownThickness.Name = "NumericUpDownThickness"
        Me.NumericUpDownThickness.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownThickness.TabIndex = 0
        Me.NumericUpDownThickness.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Pattern (0 and 1)"
        '
        'TextBoxPattern
        '
        Me.TextBoxPattern.Location = New System.Drawing.Point(120, 46)
        Me.TextBoxPattern.MaxLength = 32
        Me.TextBoxPattern.Name = "TextBoxPattern"
        Me.TextBoxPattern.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxPattern.TabIndex = 1
        '
        'CheckBoxAnimated
        '
        Me.CheckBoxAnimated.AutoSize = True
        Me.CheckBoxAnimated.Location = New System.Drawing.Point(15, 78)
        Me.CheckBoxAnimated.Name = "CheckBoxAnimated"
        Me.CheckBoxAnimated.TabIndex = 2
        Me.CheckBoxAnimated.Text = "Animated (repeat over the subpages)"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(104, 112)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(80, 24)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(190, 112)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 24)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "Cancel"
        '
        'FormLine
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(284, 150)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDownThickness)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxPattern)
        Me.Controls.Add(Me.CheckBoxAnimated)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLine"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Line Settings"
        CType(Me.NumericUpDownThickness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownThickness As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPattern As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxAnimated As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
