Public Class MainFormTests
    <Fact>
    Public Sub StartsSimulatedWithoutInstrumentAndOpensEachScreen()
        Module1.app_data_files_location = IO.Path.Combine(IO.Path.GetTempPath(), "sm-main")
        Module1.sim = False
        Dim main As New Main_Form()
        main.Show()
        Try
            Assert.True(Module1.sim)
            Dim opened As New List(Of String)
            For Each b In {main.Button1, main.Button3}
                Modal.Answer(Function(f) f IsNot main, Sub(f)
                                                           opened.Add(f.Name)
                                                           f.Close()
                                                       End Sub)
                b.PerformClick()
            Next
            Assert.Equal({"Com_Port_Dialog", "Firmware_Update"}, opened)
            main.Button2.PerformClick()
            Assert.True(Stripemaster.My.MyProject.Forms.Diagnostics.Visible)
            Stripemaster.My.MyProject.Forms.Diagnostics.Close()
        Finally
            main.Dispose()
        End Try
    End Sub
End Class
