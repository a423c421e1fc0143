<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormReg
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
        Me.LabelSerial = New System.Windows.Forms.Label()
        Me.TextBoxSerial = New System.Windows.Forms.TextBox()
        Me.LabelKey = New System.Windows.Forms.Label()
        Me.TextBoxKey = New System.Windows.Forms.TextBox()
        Me.ButtonRegister = New System.Windows.Forms.Button()
        Me.ButtonTrial = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelSerial
        '
        Me.LabelSerial.AutoSize = True
        Me.LabelSerial.Location = New System.Drawing.Point(12, 15)
        Me.LabelSerial.Name = "LabelSerial"
        Me.LabelSerial.Size = New System.Drawing.Size(36, 13)
        Me.LabelSerial.TabIndex = 0
        Me.LabelSerial.Text = "Serial"
        '
        'TextBoxSerial
        '
        Me.TextBoxSerial.Location = New System.Drawing.Point(60, 12)
        Me.TextBoxSerial.Name = "TextBoxSerial"
        Me.TextBoxSerial.ReadOnly = True
        Me.TextBoxSerial.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxSerial.TabIndex = 1
        '
        'LabelKey
        '
        Me.LabelKey.AutoSize = True
        Me.LabelKey.Location = New System.Drawing.Point(12, 44)
        Me.LabelKey.Name = "LabelKey"
        Me.LabelKey.Size = New System.Drawing.Size(25, 13)
        Me.LabelKey.TabIndex = 2
        Me.LabelKey.Text = "Key"
        '
        'TextBoxKey
        '
        Me.TextBoxKey.Location = New System.Drawing.Point(60, 41)
        Me.TextBoxKey.Name = "TextBoxKey"
        Me.TextBoxKey.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxKey.TabIndex = 3
        '
        'ButtonRegister
        '
        Me.ButtonRegister.Location = New System.Drawing.Point(104, 75)
        Me.ButtonRegister.Name = "ButtonRegister"
        Me.ButtonRegister.Size = New System.Drawing.Size(75, 23)
        Me.ButtonRegister.TabIndex = 4
        Me.ButtonRegister.Text = "Register"
        Me.ButtonRegister.UseVisualStyleBackColor = True
        '
        'ButtonTrial
        '
        Me.ButtonTrial.Location = New System.Drawing.Point(185, 75)
        Me.ButtonTrial.Name = "ButtonTrial"
        Me.ButtonTrial.Size = New System.Drawing.Size(75, 23)
        Me.ButtonTrial.TabIndex = 5
        Me.ButtonTrial.Text = "Trial"
        Me.ButtonTrial.UseVisualStyleBackColor = True
        '
        'FormReg
        '
        Me.AcceptButton = Me.ButtonRegister
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(274, 110)
        Me.Controls.Add(Me.LabelSerial)
        Me.Controls.Add(Me.TextBoxSerial)
        Me.Controls.Add(Me.LabelKey)
        Me.Controls.Add(Me.TextBoxKey)
        Me.Controls.Add(Me.ButtonRegister)
        Me.Controls.Add(Me.ButtonTrial)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormReg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Registration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelSerial As System.Windows.Forms.Label
    Friend WithEvents TextBoxSerial As System.Windows.Forms.TextBox
    Friend WithEvents LabelKey As System.Windows.Forms.Label
    Friend WithEvents TextBoxKey As System.Windows.Forms.TextBox
    Friend WithEvents ButtonRegister As System.Windows.Forms.Button
    Friend WithEvents ButtonTrial As System.Windows.Forms.Button
End Class
