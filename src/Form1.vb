''' <summary>
''' Dialog that shows the shared drawing units and, on OK, writes the checked radio button's keyword
''' into the shared ProfileType before closing.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LabelUnits.Text = "Drawing units: " & MyUnits
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' If no button is checked, ProfileType keeps whatever value it had before.
        If RadioCold.Checked Then
            ProfileType = "cold"
        ElseIf RadioThermo.Checked Then
            ProfileType = "thermo"
        ElseIf RadioThermoSimple.Checked Then
            ProfileType = "thermosimple"
        ElseIf RadioComplex.Checked Then
            ProfileType = "complex"
        End If
        Me.Close()
    End Sub
End Class
