''' <summary>
''' Exercises Module1's serial routines and Com_Port_Dialog against InstrumentStandIn, which listens
''' on InstrumentStandIn.Port only inside each Using block. Opening the port identifies the model
''' and sets the Qd and Color capability flags. Single and multi responses turn replies into
''' strings, with "ERROR" returned for commands the instrument rejects. The dialog writes the ticked
''' port to serial_port.txt in the folder that FreshProgram returns.
''' </summary>
Public Class SerialTests
    <Fact>
    Public Sub OpenSerialPortIdentifiesTheInstrumentAndRefusesOtherPorts()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            Assert.True(Module1.openserialport(InstrumentStandIn.Port))
            Assert.Equal("Stripemaster 3 Qd Color", Module1.GetModelType())
            Assert.True(Module1.SM3QdCapable)
            Assert.True(Module1.SM3ColorCapable)
            Assert.Equal(InstrumentStandIn.Port, Module1.GetSerialPortName())
            Module1.closeserialport()
            ' After closing, a port where no instrument answers is refused.
            Assert.False(Module1.openserialport("COM0"))
        End Using
    End Sub

    <Fact>
    Public Sub ResponsesComeFromTheInstrument()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            Assert.True(Module1.openserialport(InstrumentStandIn.Port))
            Assert.Equal("OK", Module1.GetSingleResponse("FACT"))
            Assert.Equal("100234", Module1.GetSingleResponse("SERN", "?"))
            ' A command the instrument rejects yields the text "ERROR" rather than an exception.
            Assert.Equal("ERROR", Module1.GetSingleResponse("SE"))
            Assert.Equal({"20417"}, Module1.GetMultiResponse("SCSN", "?"))
            ' A command that produces no lines gives an empty array, not one empty string.
            Assert.Empty(Module1.GetMultiResponse("SPST"))
            Assert.Equal({"ERROR"}, Module1.GetMultiResponse("XXXX"))
            Module1.sim = False
            Assert.Equal(26, Module1.GetRecordHeaders())
            Assert.Equal("Qd_PF_Lim", Module1.dbf_field_name(19))
            Assert.Contains("< OFRS", instrument.Lines())
            Module1.sim = True
        End Using
    End Sub

    <Fact>
    Public Sub ComPortSelectionSavesTheTickedPort()
        Dim folder = FreshProgram()
        Dim saved = IO.Path.Combine(folder, "serial_port.txt")
        Using instrument As New InstrumentStandIn()
            Dim dialog = Stripemaster.My.MyProject.Forms.Com_Port_Dialog
            dialog.Show()
            Dim index = dialog.Com_Port_List.Items.IndexOf(InstrumentStandIn.Port)
            Assert.True(index >= 0)
            Assert.Empty(dialog.Com_Port_List.CheckedItems)
            ' message is read after the click to get the text of the box that OK answered.
            Dim message = Click("OK")
            dialog.OK_Button.PerformClick()
            Assert.Equal("Invalid Com Port Selection", message())

            ' OK closes the dialog, so the default instance is fetched again before it is shown.
            dialog = Stripemaster.My.MyProject.Forms.Com_Port_Dialog
            dialog.Show()
            dialog.Com_Port_List.SetItemChecked(index, True)
            dialog.OK_Button.PerformClick()
            Assert.Equal(InstrumentStandIn.Port, IO.File.ReadAllText(saved).Trim())

            dialog = Stripemaster.My.MyProject.Forms.Com_Port_Dialog
            dialog.Show()
            ' Reopening shows the saved port already ticked.
            Assert.True(dialog.Com_Port_List.GetItemChecked(index))
            dialog.Com_Port_List.SetItemChecked(index, False)
            dialog.Cancel_Button.PerformClick()
            ' Cancel discards the unticking and leaves the saved file unchanged.
            Assert.Equal(InstrumentStandIn.Port, IO.File.ReadAllText(saved).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub AutoLocateFindsTheInstrumentOrSaysNotFound()
        FreshProgram()
        Dim dialog As Com_Port_Dialog
        Using instrument As New InstrumentStandIn()
            Module1.openserialport()
            dialog = Stripemaster.My.MyProject.Forms.Com_Port_Dialog
            dialog.Show()
            dialog.Button1.PerformClick()
            ' The label joins the model name and "Found On" with no space between them.
            Assert.Equal("Stripemaster 3 Qd ColorFound On " & InstrumentStandIn.Port, dialog.Label2.Text)
            Assert.Equal({InstrumentStandIn.Port}, dialog.Com_Port_List.CheckedItems.Cast(Of String)())
        End Using
        dialog.Button1.PerformClick()
        Assert.Equal("Instrument Not Found", dialog.Label2.Text)
        dialog.Close()
    End Sub
End Class
