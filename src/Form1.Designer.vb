<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.LabelUnits = New System.Windows.Forms.Label()
        Me.RadioCold = New System.Windows.Forms.RadioButton()
        Me.RadioThermo = New System.Windows.Forms.RadioButton()
        Me.RadioThermoSimple = New System.Windows.Forms.RadioButton()
        Me.RadioComplex = New System.Windows.Forms.RadioButton()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelUnits
        '
        Me.LabelUnits.AutoSize = True
        Me.LabelUnits.Location = New System.Drawing.Point(12, 12)
        Me.LabelUnits.Name = "LabelUnits"
        Me.LabelUnits.Size = New System.Drawing.Size(80, 13)
        Me.LabelUnits.TabIndex = 0
        Me.LabelUnits.Text = "Drawing units:"
        '
        'RadioCold
        '
        Me.RadioCold.AutoSize = True
        Me.RadioCold.Checked = True
        Me.RadioCold.Location = New System.Drawing.Point(15, 40)
        Me.RadioCold.Name = "RadioCold"
        Me.RadioCold.Size = New System.Drawing.Size(300, 17)
        Me.RadioCold.TabIndex = 1
        Me.RadioCold.TabStop = True
        Me.RadioCold.Text = "Cold profile"
        Me.RadioCold.UseVisualStyleBackColor = True
        '
        'RadioThermo
        '
        Me.RadioThermo.AutoSize = True
        Me.RadioThermo.Location = New System.Drawing.Point(15, 65)
        Me.RadioThermo.Name = "RadioThermo"
        Me.RadioThermo.Size = New System.Drawing.Size(300, 17)
        Me.RadioThermo.TabIndex = 2
        Me.RadioThermo.Text = "Thermal-break profile: outer and inner section"
        Me.RadioThermo.UseVisualStyleBackColor = True
        '
        'RadioThermoSimple
        '
        Me.RadioThermoSimple.AutoSize = True
        Me.RadioThermoSimple.Location = New System.Drawing.Point(15, 90)
        Me.RadioThermoSimple.Name = "RadioThermoSimple"
        Me.RadioThermoSimple.Size = New System.Drawing.Size(300, 17)
        Me.RadioThermoSimple.TabIndex = 3
        Me.RadioThermoSimple.Text = "Thermal-break profile: aluminium and polyamide parts"
        Me.RadioThermoSimple.UseVisualStyleBackColor = True
        '
        'RadioComplex
        '
        Me.RadioComplex.AutoSize = True
        Me.RadioComplex.Location = New System.Drawing.Point(15, 115)
        Me.RadioComplex.Name = "RadioComplex"
        Me.RadioComplex.Size = New System.Drawing.Size(300, 17)
        Me.RadioComplex.TabIndex = 4
        Me.RadioComplex.Text = "Profile with reinforcements"
        Me.RadioComplex.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(247, 145)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 5
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 180)
        Me.Controls.Add(Me.LabelUnits)
        Me.Controls.Add(Me.RadioCold)
        Me.Controls.Add(Me.RadioThermo)
        Me.Controls.Add(Me.RadioThermoSimple)
        Me.Controls.Add(Me.RadioComplex)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Profile type"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelUnits As System.Windows.Forms.Label
    Friend WithEvents RadioCold As System.Windows.Forms.RadioButton
    Friend WithEvents RadioThermo As System.Windows.Forms.RadioButton
    Friend WithEvents RadioThermoSimple As System.Windows.Forms.RadioButton
    Friend WithEvents RadioComplex As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
End Class
