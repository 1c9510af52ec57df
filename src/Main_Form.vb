Public Class Main_Form

    Private Sub Main_Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With no name, openserialport opens the saved port; without an instrument on it the
        ' program runs simulated.
        sim = Not openserialport()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Com_Port_Dialog.ShowDialog()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Diagnostics.Show()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Firmware_Update.ShowDialog()
    End Sub
End Class
