Imports System.Drawing

Public Class DiagnosticsTests
    <Fact>
    Public Sub TotalFlashesFollowTheSweepBoxes()
        Dim form As New Diagnostics()
        form.Show()
        Try
            ' Default boxes give 35 flashes at 5 seconds each, 175 s or 2 min 55 s. TextBox4 at 10
            ' gives 105 flashes, 525 s or 8 min 45 s, and a 0 in TextBox5 gives none; the label
            ' follows each text change without a click.
            Assert.Equal("Total Flashes = 35: 2 Min, 55 Sec", form.Label8.Text)
            form.TextBox4.Text = "10"
            Assert.Equal("Total Flashes = 105: 8 Min, 45 Sec", form.Label8.Text)
            form.TextBox5.Text = "0"
            Assert.Equal("Total Flashes = 0: 0 Min, 0 Sec", form.Label8.Text)
        Finally
            form.Dispose()
        End Try
    End Sub

    ' The screen on the instrument stand-in, reset to its factory values.
    Private Shared Function OpenOnInstrument(instrument As InstrumentStandIn) As Diagnostics
        Assert.True(Module1.openserialport(InstrumentStandIn.Port))
        Assert.Equal("OK", Module1.GetSingleResponse("FACT"))
        Dim form As New Diagnostics()
        form.Show()
        Return form
    End Function

    Private Shared Function Value(form As Diagnostics, row As Integer) As Object
        ' Column 2 holds a row's value; in these tests row 0 holds SERN, row 6 SCAN and row 9
        ' MSTD.
        Return form.DataGridView1.Rows(row).Cells(2).Value
    End Function

    <Fact>
    Public Sub GetValueAndReadAllFillTheValues()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            Dim form = OpenOnInstrument(instrument)
            ' rowselected is set directly in place of clicking a grid row, and Button3 then gets
            ' that row's value.
            form.rowselected = 9
            form.Button3.PerformClick()
            Assert.Equal("480", Value(form, 9))
            Assert.Equal("MSTD read as 480", form.Label1.Text)
            form.Button2.PerformClick()
            Assert.Equal("100234", Value(form, 0))
            Assert.Equal("County Road Department", Value(form, 6))
            Assert.Equal("5", Value(form, 11))
            ' After Read All, row 12 stays empty and the label ends on the message for an empty
            ' command name.
            Assert.Null(Value(form, 12))
            Assert.Equal(" is not a get command", form.Label1.Text)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SetValueMarksTheRowByTheReply()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            Dim form = OpenOnInstrument(instrument)
            Dim row0 = form.DataGridView1.Rows(0)
            form.rowselected = 0
            form.Button11.PerformClick()
            Assert.Equal("SERN not set.", form.Label1.Text)

            row0.Cells(2).Value = "123456"
            form.Button11.PerformClick()
            Assert.Equal("SERN set to 123456", form.Label1.Text)
            Assert.Equal(Color.LightGreen, row0.Cells(2).Style.BackColor)
            Assert.Equal("123456", Module1.GetSingleResponse("SERN", "?"))

            ' The instrument keeps a number setting when sent anything else.
            form.DataGridView1.Rows(9).Cells(2).Value = "abc"
            form.rowselected = 9
            form.Button11.PerformClick()
            Assert.Equal("MSTD 480", form.Label1.Text)
            Assert.Equal(Color.Red, form.DataGridView1.Rows(9).Cells(2).Style.BackColor)

            form.DataGridView1.Rows(9).Cells(2).Value = "495"
            form.Button1.PerformClick()
            Assert.Equal(" is not a settable command", form.Label1.Text)
            Assert.Equal("495", Module1.GetSingleResponse("MSTD", "?"))

            ' A value longer than its row's limit is cut when a cell is left. Mono raises
            ' CellValidated before it stores the edited value, so the cut shows at the next edit.
            Dim grid = form.DataGridView1
            For Each row In {0, 1}
                grid.CurrentCell = grid.Rows(row).Cells(2)
                grid.BeginEdit(True)
                grid.EditingControl.Text = "1234567890"
                grid.NotifyCurrentCellDirty(True)
                grid.EndEdit()
            Next
            ' Ten characters typed into row 0 come out as six; row 1's edit is the later edit that
            ' makes row 0's cut visible.
            Assert.Equal("123456", Value(form, 0))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FactoryDefaultResetsOnlyAfterOk()
        FreshProgram()
        Using instrument As New InstrumentStandIn()
            Dim form = OpenOnInstrument(instrument)
            Module1.GetSingleResponse("SERN", "777")
            ' Each answer is armed before the click, since the modal box blocks PerformClick until
            ' the timer answers it; Cancel must leave 777 in place.
            Click("Cancel")
            form.Button4.PerformClick()
            Assert.Equal("777", Module1.GetSingleResponse("SERN", "?"))
            Dim question = Click("OK")
            form.Button4.PerformClick()
            Assert.StartsWith("This will wipe out everything", question())
            Assert.Equal("Device Has Been Reset", form.Label1.Text)
            Assert.Equal("100234", Module1.GetSingleResponse("SERN", "?"))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SavedConfigurationOpensAgain()
        Dim folder = FreshProgram()
        Dim file = IO.Path.Combine(folder, "diagnostics.txt")
        Dim form As New Diagnostics()
        form.Show()
        ' No instrument is used: Button8 writes the grid and the text boxes to the file the save
        ' dialog is answered with, and Button7 reads that file into a new form.
        form.DataGridView1.Rows(6).Cells(2).Value = "Highway Crew"
        form.TextBox1.Text = "505"
        form.TextBox10.Text = "250"
        AnswerFile(form.SaveFileDialog1, file)
        form.Button8.PerformClick()
        Assert.True(IO.File.Exists(file))
        form.Dispose()

        form = New Diagnostics()
        form.Show()
        AnswerFile(form.OpenFileDialog1, file)
        form.Button7.PerformClick()
        Assert.Equal("Highway Crew", Value(form, 6))
        Assert.Equal("SCAN", form.DataGridView1.Rows(6).Cells(0).Value)
        Assert.Equal("505", form.TextBox1.Text)
        Assert.Equal("250", form.TextBox10.Text)
        form.Dispose()
    End Sub

    Private Shared Sub WaitForSweep(form As Diagnostics)
        ' Waits up to two minutes while the worker runs or the start button stays disabled; the
        ' last Pump lets messages the worker posted at its end reach the form.
        Dim until = Date.Now.AddSeconds(120)
        Do While (form.BackgroundWorker1.IsBusy OrElse Not form.Button6.Enabled) AndAlso Date.Now < until
            Pump(50)
        Loop
        Pump()
    End Sub

    <Fact>
    Public Sub ColumnHeaderClickHidesTheLegend()
        Dim form As New Diagnostics()
        form.Show()
        ' Windows raises CellMouseClick with row index -1 for a column header; Mono's grid does not.
        Dim key = GetType(DataGridView).GetField("CellMouseClickEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim events = CType(GetType(ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form.DataGridView1), ComponentModel.EventHandlerList)
        ' The grid's CellMouseClick handlers are taken from its protected event list by the static
        ' key and called directly, as a header click at column 0, row -1.
        events(key).DynamicInvoke(form.DataGridView1, New DataGridViewCellMouseEventArgs(0, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        Assert.False(form.Label15_BTT.Visible)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub OptimizeDelaysFindsTheBestDelaysAndCanBeCancelled()
        FreshProgram()
        ' The worker must leave the grid to the UI thread.
        Control.CheckForIllegalCrossThreadCalls = True
        Using instrument As New InstrumentStandIn()
            Dim form = OpenOnInstrument(instrument)
            form.TextBox7.Text = "0"
            form.Button6.PerformClick()
            ' Button5 cancels straight after Button6 starts the sweep, so the sweep stops short of
            ' the seven rows a full run makes.
            form.Button5.PerformClick()
            WaitForSweep(form)
            Assert.True(form.Button6.Enabled)
            Assert.True(form.DataGridView2.Rows.Count < 7)

            form.Button6.PerformClick()
            WaitForSweep(form)
            Dim rows = form.DataGridView2.Rows.Cast(Of DataGridViewRow)().ToList()
            Assert.Equal({485, 490, 495, 500, 505, 510, 515}, rows.Select(Function(r) CInt(r.Cells(1).Value)))
            Dim best = rows.Single(Function(r) r.DefaultCellStyle.BackColor = Color.LightSkyBlue)
            Assert.Equal(500, CInt(best.Cells(1).Value))
            Assert.Equal(490, CInt(best.Cells(2).Value))
            Assert.True(CDbl(best.Cells(15).Value) > 300)
            Assert.Equal("PASS", form.Label14.Text)
            ' The winning transmit delay is copied into the MSTD row, and MSRD went out raw as one
            ' of the sweep's one-line commands.
            Assert.Equal("500", Value(form, 9))
            Assert.Contains("< MSRD 490", instrument.Lines())
            form.Close()
        End Using
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

    <Fact>
    Public Sub SaveInstrumentConfigReadsItsReply()
        Dim folder = FreshProgram()
        Using instrument As New InstrumentStandIn()
            Dim form = OpenOnInstrument(instrument)
            Module1.GetSingleResponse("SCAN", "Highway Crew")
            form.Button9.PerformClick()
            Assert.Equal("Highway Crew", Module1.GetSingleResponse("SCAN", "?"))
            Assert.Contains("SCAN|Highway Crew", IO.File.ReadAllLines(IO.Path.Combine(folder, "instrument.settings")))
            form.Close()
        End Using
    End Sub
End Class
