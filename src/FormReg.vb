''' <summary>
''' Registration dialog that shows the serial from SecurityManager and offers two ways through: a
''' key that passes CheckKey sets RegVal to "ok", and a trial while the TrialExDate setting is still
''' ahead sets Tryme to "trial". Each button closes the dialog only on success and otherwise shows a
''' message.
''' </summary>
Public Class FormReg

    Private Sub FormReg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' only what is chosen in this dialog counts
        RegVal = ""
        Tryme = ""
        TextBoxSerial.Text = New SecurityManager().GetSerial().ToString()
    End Sub

    Private Sub ButtonRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRegister.Click
        ' Val reads only the leading number of the text, so an empty or non-numeric key is checked
        ' as 0.
        If New SecurityManager().CheckKey(Val(TextBoxKey.Text)) Then
            RegVal = "ok"
            Me.Close()
        Else
            MsgBox("The key is not valid.", MsgBoxStyle.Exclamation, "Registration")
        End If
    End Sub

    Private Sub ButtonTrial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTrial.Click
        If Now < My.Settings("TrialExDate") Then
            Tryme = "trial"
            Me.Close()
        Else
            MsgBox("The trial period has expired.", MsgBoxStyle.Exclamation, "Registration")
        End If
    End Sub
End Class
