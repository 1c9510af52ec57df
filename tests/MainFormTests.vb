''' <summary>
''' Checks how Main_Form picks its mode at startup through the shared Module1.sim flag. With no
''' instrument reachable, showing the form sets sim to True. With InstrumentStandIn listening on the
''' port saved by SavePort, it sets sim to False. Each test calls FreshProgram first and disposes
''' the form when done.
''' </summary>
Public Class MainFormTests
    <Fact>
    Public Sub StartsSimulatedWithoutInstrumentAndOpensEachScreen()
        FreshProgram()
        Module1.sim = False
        Dim main As New Main_Form()
        main.Show()
        Try
            Assert.True(Module1.sim)
            Dim opened As New List(Of String)
            ' Button1 and Button3 open modal forms. The callback records each form's name and
            ' closes it so that PerformClick returns, which makes the expected list follow button
            ' order.
            For Each b In {main.Button1, main.Button3}
                Answer(Function(f) f.Modal, Sub(f)
                                                opened.Add(f.Name)
                                                f.Close()
                                            End Sub)
                b.PerformClick()
            Next
            Assert.Equal({"Com_Port_Dialog", "Firmware_Update"}, opened)
            ' Button2 shows Diagnostics without blocking, so the test checks its visibility and
            ' then closes it explicitly.
            main.Button2.PerformClick()
            Assert.True(Stripemaster.My.MyProject.Forms.Diagnostics.Visible)
            Stripemaster.My.MyProject.Forms.Diagnostics.Close()
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub StartsOnTheInstrumentAtTheSavedPort()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            SavePort(InstrumentStandIn.Port)
            ' sim starts True so that the False assertion shows the form itself cleared the flag.
            Module1.sim = True
            Dim main As New Main_Form()
            main.Show()
            Assert.False(Module1.sim)
            main.Dispose()
            ' sim is shared module state, so it is reset after disposal for the tests that follow.
            Module1.sim = True
        End Using
    End Sub
End Class
