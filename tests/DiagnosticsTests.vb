Public Class DiagnosticsTests
    <Fact>
    Public Sub TotalFlashesFollowTheSweepBoxes()
        Dim form As New Diagnostics()
        form.Show()
        Try
            Assert.Equal("Total Flashes = 35: 2 Min, 55 Sec", form.Label8.Text)
            form.TextBox4.Text = "10"
            Assert.Equal("Total Flashes = 105: 8 Min, 45 Sec", form.Label8.Text)
            form.TextBox5.Text = "0"
            Assert.Equal("Total Flashes = 0: 0 Min, 0 Sec", form.Label8.Text)
        Finally
            form.Dispose()
        End Try
    End Sub
End Class
