<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFont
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
        Me.TextBoxText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBoxFont = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NumericUpDownSize = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxBold = New System.Windows.Forms.CheckBox()
        Me.CheckBoxItalic = New System.Windows.Forms.CheckBox()
        Me.CheckBoxUnderline = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.NumericUpDownSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Text"
        '
        'TextBoxText
        '
        Me.TextBoxText.Location = New System.Drawing.Point(80, 14)
        Me.TextBoxText.Name = "TextBoxText"
        Me.TextBoxText.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxText.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Font"
        '
        'ComboBoxFont
        '
        Me.ComboBoxFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFont.Location = New System.Drawing.Point(80, 45)
        Me.ComboBoxFont.Name = "ComboBoxFont"
        Me.ComboBoxFont.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxFont.Sorted = True
        Me.ComboBoxFont.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Size"
        '
        'NumericUpDownSize
        '
        Me.NumericUpDownSize.Location = New System.Drawing.Point(80, 78)
        Me.NumericUpDownSize.Maximum = New Decimal(New Integer() {72, 0, 0, 0})
        Me.NumericUpDownSize.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.NumericUpDownSize.Name = "NumericUpDownSize"
        Me.NumericUpDownSize.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownSize.TabIndex = 2
        Me.NumericUpDownSize.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'CheckBoxBold
        '
        Me.CheckBoxBold.AutoSize = True
        Me.CheckBoxBold.Location = New System.Drawing.Point(15, 112)
        Me.CheckBoxBold.Name = "CheckBoxBold"
        Me.CheckBoxBold.TabIndex = 3
        Me.CheckBoxBold.Text = "Bold"
        '
        'CheckBoxItalic
        '
        Me.CheckBoxItalic.AutoSize = True
        Me.CheckBoxItalic.Location = New System.Drawing.Point(95, 112)
        Me.CheckBoxItalic.Name = "CheckBoxItalic"
        Me.CheckBoxItalic.TabIndex = 4
        Me.CheckBoxItalic.Text = "Italic"
        '
        'CheckBoxUnderline
        '
        Me.CheckBoxUnderline.AutoSize = True
        Me.CheckBoxUnderline.Location = New System.Drawing.Point(175, 112)
        Me.CheckBoxUnderline.Name = "CheckBoxUnderline"
        Me.CheckBoxUnderline.TabIndex = 5
        Me.CheckBoxUnderline.Text = "Underline"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(114, 148)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(80, 24)
        Me.ButtonOK.TabIndex = 6
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(200, 148)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(80, 24)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        '
        'FormFont
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(294, 186)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBoxFont)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NumericUpDownSize)
        Me.Controls.Add(Me.CheckBoxBold)
        Me.Controls.Add(Me.CheckBoxItalic)
        Me.Controls.Add(Me.CheckBoxUnderline)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFont"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Text Settings"
        CType(Me.NumericUpDownSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxFont As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxBold As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxItalic As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUnderline As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
