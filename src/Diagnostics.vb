' Runs a diagnostics form for an instrument reached over a serial port. It has two jobs: reading
' and writing a table of named device settings, and sweeping transmit and receive delays to find
' the pair with the best signal-to-noise ratio. The settings grid is built at load from a fixed
' array of command records. Each row is set or read through the shared index rowselected by the
' Button11 and Button3 handlers, which the set-all and get-all buttons call once per row. The
' sweep runs on BackgroundWorker1, paces its flashes with delay_period, and reaches controls only
' through the Invoke and BeginInvoke wrappers. At the end it programs the best delays back into
' the device, grades the result against a threshold, and triggers a read-back of every setting.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO 'for txt file parsing
Imports System.Drawing
Imports System.IO.Ports 'for com ports
Imports System.Threading

Public Class Diagnostics

    ''' <summary>
    ''' One device command: its mnemonic, the text shown beside it, the longest value CellValidated
    ''' keeps, and whether the set and get handlers accept it.
    ''' </summary>
    Public Structure diagnostics_command
        Public command As String
        Public description As String
        Public max_val_length As Integer
        Public setcommand As Boolean
        Public getcommand As Boolean
    End Structure

    Public passcolor As Color
    Public failcolor As Color
    Public noresponsecolor As Color
    Public basecolor As Color
    ''' <summary>
    ''' The sweep parameter boxes, filled at load. The save routine writes them by Name and the open
    ''' routine matches file lines to them by exact Name.
    ''' </summary>
    Private all_textboxes() As TextBox
    ''' <summary>
    ''' Fifteen slots (bounds 0 to 14), of which Load fills twelve. Every loop over grid 1 uses this
    ''' array's length, so the grid has fifteen rows. The last three carry an empty command, a
    ''' length limit of zero and both flags False.
    ''' </summary>
    Private diagnostics_commands(14) As diagnostics_command
    ''' <summary>
    ''' Holds the last device reply. It is shared by the UI handlers and the background sweep.
    ''' </summary>
    Private readline As String
    ''' <summary>
    ''' Index of the grid 1 row that Button11 and Button3 act on. RowEnter sets it when the user
    ''' moves rows, and the set-all and get-all loops step it through every row.
    ''' </summary>
    Public rowselected As Integer
    ''' <summary>
    ''' Checked by delay_period on each pass. DoWork clears it at the start of a run.
    ''' </summary>
    Public cancel_delay As Boolean
    ''' <summary>
    ''' Each handler pair below has a public wrapper that marshals to the UI thread and an Actual
    ''' method that runs there. Text and back-colour changes use BeginInvoke and return at once. Row
    ''' adds, enable, disable and click use Invoke and wait for the UI thread to finish.
    ''' </summary>
    Public Delegate Sub SetUITextHandler(ByVal UIObj As Object, ByVal UIString As String)
    Public SetUITextHandle As New SetUITextHandler(AddressOf SetUITextActual)

    Public Delegate Sub SetUIBackcolorHandler(ByVal UIObj As Object, ByVal UIBackcolor As Color)
    Public SetUIBackcolorHandle As New SetUIBackcolorHandler(AddressOf SetUIBackcolorActual)

    Public Delegate Sub AddRowHandler(ByVal UIObj As Object)
    Public AddRowHandle As New AddRowHandler(AddressOf AddRowActual)

    Public Delegate Sub ObjectEnableHandler(ByVal UIObj As Object)
    Public ObjectEnableHandle As New ObjectEnableHandler(AddressOf ObjectEnableActual)

    Public Delegate Sub ObjectDisableHandler(ByVal UIObj As Object)
    Public ObjectDisableHandle As New ObjectDisableHandler(AddressOf ObjectDisableActual)

    Public Delegate Sub ObjectClickHandler(ByVal UIObj As Object)
    Public ObjectClickHandle As New ObjectClickHandler(AddressOf ObjectClickActual)

    ''' <summary>
    ''' Epoch seconds recorded when delay_period last returned normally. Each wait is measured from
    ''' this moment, so time spent on serial traffic since then counts toward the wait.
    ''' </summary>
    Public delay_time As Double
    Private Sub Diagnostics_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The order here is the order the save routine writes the boxes in.
        all_textboxes = New TextBox() {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5, TextBox6, TextBox7, TextBox8, TextBox9, TextBox10}
        passcolor = Color.LightGreen
        failcolor = Color.Red
        noresponsecolor = Color.LightPink
        basecolor = Color.White

        'have it start out ready and white
        SetUIText(Label14, "READY")
        SetUIBackcolor(Label14, basecolor)

        Label15_BTT.Visible = True
        Label15_BTT.Hide()

        ' A grid 1 row index equals its index in this array. The set, get, validation, save and
        ' open code all rely on that match.
        diagnostics_commands(0).command = "SERN" : diagnostics_commands(1).command = "SMFD" : diagnostics_commands(2).command = "SLSD" : diagnostics_commands(3).command = "SCSN"
        diagnostics_commands(4).command = "SCVL" : diagnostics_commands(5).command = "SCXL" : diagnostics_commands(6).command = "SCAN" : diagnostics_commands(7).command = "SLSN"
        diagnostics_commands(8).command = "SLSE" : diagnostics_commands(9).command = "MSTD" : diagnostics_commands(10).command = "MCER" : diagnostics_commands(11).command = "MQER"

        diagnostics_commands(0).description = "Instrument Serial Number" : diagnostics_commands(1).description = "Manufacturing Date (MM-DD-YYYY)" : diagnostics_commands(2).description = "Last Service Data (MM-DD-YYYY)"
        diagnostics_commands(3).description = "Cal Standard Serial#" : diagnostics_commands(4).description = "Cal Standard Value" : diagnostics_commands(5).description = "Cal Standard Value - Qd"
        diagnostics_commands(6).description = "Customer Name" : diagnostics_commands(7).description = "Technical Support Name" : diagnostics_commands(8).description = "Technical Support Website"
        diagnostics_commands(9).description = "Detector Tx Delay" : diagnostics_commands(10).description = "Calibration Error Max (%)" : diagnostics_commands(11).description = "Calibration Error Max Qd(%)"

        diagnostics_commands(0).max_val_length = 6 : diagnostics_commands(1).max_val_length = 10 : diagnostics_commands(2).max_val_length = 10 : diagnostics_commands(3).max_val_length = 5
        diagnostics_commands(4).max_val_length = 5 : diagnostics_commands(5).max_val_length = 5 : diagnostics_commands(6).max_val_length = 25 : diagnostics_commands(7).max_val_length = 25
        diagnostics_commands(8).max_val_length = 25 : diagnostics_commands(9).max_val_length = 4 : diagnostics_commands(10).max_val_length = 4 : diagnostics_commands(11).max_val_length = 4

        ' All twelve filled commands are both settable and readable, so only the three empty slots
        ' are refused by Button11 and Button3.
        diagnostics_commands(0).setcommand = True : diagnostics_commands(1).setcommand = True : diagnostics_commands(2).setcommand = True : diagnostics_commands(3).setcommand = True : diagnostics_commands(4).setcommand = True : diagnostics_commands(5).setcommand = True
        diagnostics_commands(6).setcommand = True : diagnostics_commands(7).setcommand = True : diagnostics_commands(8).setcommand = True : diagnostics_commands(9).setcommand = True : diagnostics_commands(10).setcommand = True : diagnostics_commands(11).setcommand = True
        diagnostics_commands(0).getcommand = True : diagnostics_commands(1).getcommand = True : diagnostics_commands(2).getcommand = True : diagnostics_commands(3).getcommand = True : diagnostics_commands(4).getcommand = True : diagnostics_commands(5).getcommand = True
        diagnostics_commands(6).getcommand = True : diagnostics_commands(7).getcommand = True : diagnostics_commands(8).getcommand = True : diagnostics_commands(9).getcommand = True : diagnostics_commands(10).getcommand = True : diagnostics_commands(11).getcommand = True

        ' Columns 0 and 1 are locked, which leaves only column 2, the value, editable by the user.
        DataGridView1.Rows.Clear()
        For I = 0 To diagnostics_commands.Length - 1 'add the possible defaults to the grid dataview
            DataGridView1.Rows.Add()
            DataGridView1.Rows(I).Cells(0).Value = diagnostics_commands(I).command
            DataGridView1.Rows(I).Cells(1).Value = diagnostics_commands(I).description
            DataGridView1.Rows(I).Cells(0).ReadOnly = True
            DataGridView1.Rows(I).Cells(1).ReadOnly = True
        Next

        'set up the columns in the second datagridview
        For I = 3 To 15
            ' Grid 2 layout as filled by DoWork: column 0 row number, 1 Tx delay, 2 Rx delay, then
            ' six pairs of mean (odd columns 3 to 13) and standard deviation (even columns 4 to
            ' 14), and signal-to-noise in column 15.
            DataGridView2.Columns(I).DefaultCellStyle.Format = "F2"
        Next
        For I = 4 To 14 Step 2
            ' Blue marks the standard deviation columns, 4, 6, 8, 10, 12 and 14.
            DataGridView2.Columns(I).DefaultCellStyle.ForeColor = Color.Blue
        Next
        ' Column 15 holds the signal-to-noise ratio used to pick the best row.
        DataGridView2.Columns(15).DefaultCellStyle.Font = New Font(DataGridView2.DefaultCellStyle.Font, FontStyle.Bold)


    End Sub

    Private Sub dataGridView1_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating

    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Closing the port here frees it for other programs. Any error is only shown, and the form
        ' still closes.
        Try ' Catch any serial port errors here
            If _serialPort.IsOpen Then 'Close serial port when exiting
                _serialPort.Close()
            End If
        Catch open_error As Exception
            MsgBox(open_error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets every row in turn. PerformClick runs Button11_Click synchronously, so each row is sent
    ''' and coloured before the next one starts.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim I As Integer

        For I = 0 To diagnostics_commands.Length - 1

            ' Selecting the row only highlights it. The handler reads rowselected, which the next
            ' line sets.
            DataGridView1.Rows(I).Selected = True
            rowselected = I
            Button11.PerformClick()
            ' Repaints the grid so each row's colour shows while the loop is still running on the
            ' UI thread.
            DataGridView1.Update()
        Next
        ' Leaves a single cell selected once the loop ends. rowselected stays at the last row
        ' index.
        DataGridView1.Rows(0).Cells(0).Selected = True

    End Sub

    ''' <summary>
    ''' Applies every row's length limit after any edit, not only to the edited cell. For example,
    ''' SERN has a limit of 6, so "12345678" becomes "123456". The three empty slots have a limit of
    ''' zero, so any text in them becomes an empty string.
    ''' </summary>
    Private Sub DataGridView1_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValidated
        Dim I As Integer

        For I = 0 To diagnostics_commands.Length - 1
            If Not IsNothing(DataGridView1.Rows(I).Cells(2).Value) Then 'shorten any value entries that are too long. 
                If Len(DataGridView1.Rows(I).Cells(2).Value.ToString) > diagnostics_commands(I).max_val_length Then
                    DataGridView1.Rows(I).Cells(2).Value = Microsoft.VisualBasic.Strings.Left(DataGridView1.Rows(I).Cells(2).Value.ToString, diagnostics_commands(I).max_val_length)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends the selected row's value to the device and colours the row pass, fail or no-response.
    ''' Unsettable rows and empty values only produce a message in Label1.
    ''' </summary>
    Private Sub Button11_Click(sender As System.Object, e As System.EventArgs) Handles Button11.Click
        If Not diagnostics_commands(rowselected).setcommand Then
            Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " is not a settable command"
        Else
            ' Clears the cell's previous result colour before the new attempt.
            DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = basecolor
            If IsNothing(DataGridView1.Rows(rowselected).Cells(2).Value) Then
                Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " not set."
            Else
                Try
                    ' Sends the command with the value as its argument. Any exception, such as a
                    ' read timeout, falls to the Catch and is shown as No Response.
                    readline = GetSingleResponse(DataGridView1.Rows(rowselected).Cells(0).Value, DataGridView1.Rows(rowselected).Cells(2).Value, "")
                    ' A write counts as accepted when the reply text contains the value sent. For
                    ' example, a reply of "SERN 123456 OK" passes a value of 123456.
                    If readline.Contains(DataGridView1.Rows(rowselected).Cells(2).Value) Then
                        Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " set to " & DataGridView1.Rows(rowselected).Cells(2).Value
                        ' Both the row default style and the cell style are set, so the value cell
                        ' also shows the colour.
                        DataGridView1.Rows(rowselected).DefaultCellStyle.BackColor = passcolor
                        DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = passcolor
                    Else
                        Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " " & readline
                        DataGridView1.Rows(rowselected).DefaultCellStyle.BackColor = failcolor
                        DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = failcolor
                    End If
                Catch ex As Exception
                    Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " - No Response"
                    DataGridView1.Rows(rowselected).DefaultCellStyle.BackColor = noresponsecolor
                    DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = noresponsecolor
                End Try
            End If
        End If
    End Sub



    ' place all buttons used for datagridview1 rows into view given the scroll position of datagridview1
    Private Sub DataGridView1_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        ' Moves the set and get buttons beside the entered row: grid top + header height + (row
        ' index − first visible row) × row height. For example, row 5 with row 2 at the top,
        ' 22-pixel rows and a 25-pixel header puts them 91 pixels below the grid top. Every row is
        ' assumed to be the height of row 0.
        Button11.Top = DataGridView1.Top + e.RowIndex * DataGridView1.Rows(0).Height + DataGridView1.ColumnHeadersHeight - DataGridView1.FirstDisplayedScrollingRowIndex * DataGridView1.Rows(0).Height
        Button3.Top = DataGridView1.Top + e.RowIndex * DataGridView1.Rows(0).Height + DataGridView1.ColumnHeadersHeight - DataGridView1.FirstDisplayedScrollingRowIndex * DataGridView1.Rows(0).Height
        ' Makes the moved buttons act on this row.
        rowselected = e.RowIndex
    End Sub

    ''' <summary>
    ''' Reads every row in turn through Button3_Click, in the same way Button1 drives Button11.
    ''' DoWork also clicks this button at the end of a sweep, so grid 1 then shows the newly
    ''' programmed values.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim I As Integer

        For I = 0 To diagnostics_commands.Length - 1
            DataGridView1.Rows(I).Selected = True
            rowselected = I
            Button3.PerformClick()
            DataGridView1.Update()
        Next

        DataGridView1.Rows(0).Cells(0).Selected = True
        DataGridView1.Update()
    End Sub

    ''' <summary>
    ''' Reads the selected row's setting from the device into its value cell. A successful read
    ''' leaves the cell white, because only the no-response path colours it.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        If Not diagnostics_commands(rowselected).getcommand Then
            Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " is not a get command"
        Else 'it is a get command
            DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = basecolor
            Try
                ' A value of "?" asks the device for the current setting instead of setting it.
                readline = GetSingleResponse(DataGridView1.Rows(rowselected).Cells(0).Value, "?", "")
                ' Replace works on non-overlapping pairs in a single pass, so three spaces become
                ' two and four become two.
                readline = Replace(readline, "  ", " ") 'look out for double spaces in the read line, and replace with a single space
                DataGridView1.Rows(rowselected).Cells(2).Value = readline
                Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " read as " & readline 'don't know in necessarily the command was verified - the Getsinglelinereading will have it checked though if it compared with first command 
            Catch ex As Exception
                ' The previous cell value is left in place when no reply comes.
                Label1.Text = DataGridView1.Rows(rowselected).Cells(0).Value & " - No Response"
                DataGridView1.Rows(rowselected).DefaultCellStyle.BackColor = noresponsecolor
                DataGridView1.Rows(rowselected).Cells(2).Style.BackColor = noresponsecolor
            End Try
        End If
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
    End Sub

    Private Sub ExitDiagnosticsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Diagnostics_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then sends FACT. The reset counts as done when the reply contains OK.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click


        If MessageBox.Show("This will wipe out everything, including calibration and system data.  Continue?", "Clear All Memory", _
                MessageBoxButtons.OKCancel) = DialogResult.OK Then ' asks are you sure
            Try
                Label1.Text = "Resetting Device to Factory Defaults"
                ' Forces the message to paint before the blocking serial call.
                Label1.Update()
                readline = GetSingleResponse("FACT", "", "")
                If readline.Contains("OK") Then
                    Label1.Text = "Device Has Been Reset"
                Else
                    Label1.Text = "Error Resetting Device"
                End If
            Catch factory_error As Exception
                MsgBox(factory_error.Message)
            End Try
        End If
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs)
        Me.Close() 'temp point to close out this window'
    End Sub


    ''' <summary>
    ''' Returns whole seconds from 1 January 1970 to the given date. The Double from TotalSeconds is
    ''' rounded to the nearest whole number when stored in the Integer.
    ''' </summary>
    Public Function DateTimeToEpoch(ByVal DateTimeValue As Date) As Integer
        Dim retval As Integer

        Try
            ' Date.Now is local time, so this is not a UTC epoch. delay_period only subtracts two of
            ' these values, so the offset cancels. The parse of the 1970 string follows the
            ' current culture.
            retval = DateTimeValue.Subtract(CDate("1.1.1970 00:00:00")).TotalSeconds
        Catch ex As OverflowException
            ' Differences too large for an Integer come back as -1 instead of raising an error.
            retval = -1
        End Try

        Return retval
    End Function


    ' careful- this can be a dangerous look at this
    Private Function delay_period(ByVal period_time As Integer)
        ' Waits until more than period_time whole seconds have passed since delay_time, then
        ' resets delay_time to now. For example, with delay_time 1000 and period_time 2, the loop
        ' ends once the clock reaches 1003. A period of 0 or less skips the wait and only resets
        ' the start point, which is how DoWork starts its timing.
        If period_time > 0 Then
            ' The loop polls every 100 ms and shows the elapsed seconds in Label11. A -1 return
            ' leaves delay_time unchanged.
            Do Until period_time + delay_time < DateTimeToEpoch(Date.Now)
                'create a false display warn countdown each seconds
                SetUIText(Label11, (DateTimeToEpoch(Date.Now) - delay_time).ToString("F1")) 'increment second
                ' cancel_delay is the only thing that cuts the wait short. BackgroundWorker
                ' cancellation is not seen inside this loop.
                If cancel_delay Then Return (-1) 'accelerated exit if cancelled
                Thread.Sleep(100)
            Loop
        End If
        ' Becomes the starting point for the next call's wait.
        delay_time = DateTimeToEpoch(Date.Now)
        Return 1
    End Function

    ''' <summary>
    ''' Starts a sweep. The start button is disabled and the cancel button enabled until DoWork ends
    ''' or is cancelled.
    ''' </summary>
    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        Button6.Enabled = False
        Button5.Enabled = True
        ' Empties the results grid, so row indices in DoWork start again at 0.
        DataGridView2.RowCount = 0 'clear all data rows from datagridview2
        ' RunWorkerAsync raises an error if the worker is already running. Disabling Button6 first
        ' keeps it from being clicked again during a run.
        BackgroundWorker1.RunWorkerAsync()
        SetUIText(Label14, "TESTING")
        SetUIBackcolor(Label14, basecolor)

    End Sub

    ''' <summary>
    ''' Loads a saved settings file into grid 1 and the sweep boxes, first remembering the chosen
    ''' folder for the next dialog.
    ''' </summary>
    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click

        If My.Computer.FileSystem.FileExists(app_data_files_location & "\diagnostic_files_location.txt") Then

            ' The remembered folder is shared with the save dialog in Button8.
            OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.ReadAllText(app_data_files_location & "\diagnostic_files_location.txt") 'open directory last 
        Else
            OpenFileDialog1.InitialDirectory = "c:\" 'open the default database_location
        End If
        OpenFileDialog1.Filter = "Text File (*.txt)|*.txt"
        ' Clearing the name means a cancelled dialog leaves an empty path, so the FileExists check
        ' below skips the read.
        OpenFileDialog1.FileName = ""

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim pos As Integer
            Dim file_dir As String = OpenFileDialog1.FileName

            'get the file path and store it for the next time 
            For pos = file_dir.Length - 1 To 1 Step -1
                ' Scans back to the last backslash. For example, "C:\data\run1.txt" gives
                ' "C:\data". A name with no backslash leaves pos at 0 and stores an empty string.
                If file_dir(pos) = "\" Then Exit For
            Next
            file_dir = file_dir.Substring(0, pos)
            If Not My.Computer.FileSystem.DirectoryExists(app_data_files_location) Then My.Computer.FileSystem.CreateDirectory(app_data_files_location)

            My.Computer.FileSystem.WriteAllText(app_data_files_location & "\diagnostic_files_location.txt", file_dir, False)

        End If 'if newfilename has a path

        ' The read happens only after a file was chosen.
        If My.Computer.FileSystem.FileExists(OpenFileDialog1.FileName) Then 'if the file exists-read in 
            Try
                ' ReadLine returns the raw line, so the fields come from Split on "|" and not from
                ' the parser's delimiter setting.
                Using MyReader As New TextFieldParser(OpenFileDialog1.OpenFile) ' FileIO  

                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.SetDelimiters("|")
                    Dim currentRow As String() 'intakes an array of strings into each line
                    ' Loop through the fields in the file. 
                    ' If end of file is reached, exit the loop. 
                    Do While Not MyReader.EndOfData
                        ' A line with too few fields throws when fields 1 or 2 are read. This
                        ' Catch swallows that error, so the line is skipped, as is the "-Delay
                        ' Config Section-" header line.
                        Try
                            ' Process the current row's fields. 
                            currentRow = Split(MyReader.ReadLine(), "|")
                            ' Each line is first tried against the command slots, then against the
                            ' text box names.
                            If currentRow(0).Length > 0 Then 'if the first string on the array is not blank
                                For I = 0 To diagnostics_commands.Length - 1
                                    ' The match uses Contains, so the file's own command text is
                                    ' copied into cell 0. Slots 12 to 14 have no command and match
                                    ' nothing.
                                    If diagnostics_commands(I).command <> "" AndAlso currentRow(0).Contains(diagnostics_commands(I).command) Then
                                        DataGridView1.Rows(I).Cells(0).Value = currentRow(0)
                                        DataGridView1.Rows(I).Cells(1).Value = currentRow(1)
                                        DataGridView1.Rows(I).Cells(2).Value = currentRow(2)
                                    End If
                                Next
                                For I = 0 To all_textboxes.Length - 1
                                    ' The name match is exact, so "TextBox1" does not pick up the
                                    ' "TextBox10" line.
                                    If currentRow(0) = all_textboxes(I).Name Then
                                        all_textboxes(I).Text = currentRow(1)
                                    End If
                                Next
                            End If
                        Catch ex As Exception

                        End Try
                    Loop
                End Using
            Catch Iex As Exception
                MsgBox(Iex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Saves grid 1 and the sweep boxes in the format Button7 reads: one
    ''' "command|description|value" line per slot, then a header line, then "TextBoxName|text"
    ''' lines.
    ''' </summary>
    Private Sub Button8_Click(sender As System.Object, e As System.EventArgs) Handles Button8.Click
        Dim pos As Integer
        If My.Computer.FileSystem.FileExists(app_data_files_location & "\diagnostic_files_location.txt") Then

            SaveFileDialog1.InitialDirectory = My.Computer.FileSystem.ReadAllText(app_data_files_location & "\diagnostic_files_location.txt") 'open directory last 
        Else
            SaveFileDialog1.InitialDirectory = "c:\" 'open the default database_location
        End If
        SaveFileDialog1.Filter = "Text File (*.txt)|*.txt"
        SaveFileDialog1.RestoreDirectory = False

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Not My.Computer.FileSystem.DirectoryExists(app_data_files_location) Then My.Computer.FileSystem.CreateDirectory(app_data_files_location)

            Dim file_dir As String = SaveFileDialog1.FileName
            'get the file path and store it for the next time 
            For pos = file_dir.Length - 1 To 1 Step -1
                If file_dir(pos) = "\" Then Exit For
            Next
            ' Finds the folder in the same way as Button7, for the shared remembered-location
            ' file.
            file_dir = file_dir.Substring(0, pos)
            My.Computer.FileSystem.WriteAllText(app_data_files_location & "\diagnostic_files_location.txt", file_dir, False)
            Try
                ' Passing False to the constructor overwrites any existing file.
                Dim outfile As New System.IO.StreamWriter(SaveFileDialog1.FileName, False)
                For I = 0 To diagnostics_commands.Length - 1
                    ' All fifteen slots are written, so the three empty ones appear as "||" lines.
                    outfile.WriteLine(DataGridView1.Rows(I).Cells(0).Value & "|" & DataGridView1.Rows(I).Cells(1).Value & "|" & DataGridView1.Rows(I).Cells(2).Value)
                Next
                ' The open routine skips this header line, because it has only one field.
                outfile.WriteLine("-Delay Config Section-")
                For I = 0 To all_textboxes.Length - 1
                    outfile.WriteLine(all_textboxes(I).Name & "|" & all_textboxes(I).Text)
                Next
                outfile.Close()
            Catch savec_error As Exception
                MsgBox(savec_error.Message)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Estimates the sweep size from the span, step, reading count and per-flash delay boxes. For
    ''' example, Tx span 30 / step 5 + 1 = 7 steps and Rx span 20 / step 10 + 1 = 3 steps. With 5
    ''' readings that gives 105 flashes, and at 2 seconds each that is 210 seconds, or 3 Min, 30
    ''' Sec. Warm-up flashes are not counted.
    ''' </summary>
    Private Sub calc_flashes_and_time()
        Dim tx_step_count As Integer
        Dim rx_step_count As Integer
        Dim total_flashes As Integer
        Dim total_minutes As Integer
        Dim total_seconds As Integer

        Try
            ' "/" gives a Double that is rounded into the Integer. A zero step overflows that
            ' conversion, and an empty box fails CInt. Either error jumps to the empty Catch.
            tx_step_count = CInt(TextBox3.Text) / CInt(TextBox5.Text) + 1
            rx_step_count = CInt(TextBox4.Text) / CInt(TextBox6.Text) + 1
            total_flashes = tx_step_count * rx_step_count * CInt(TextBox8.Text)
            Dim total_sec As Integer = total_flashes * CInt(TextBox7.Text)
            ' Integer division splits the total into whole minutes, and the remainder is the
            ' seconds.
            total_minutes = total_sec \ 60
            total_seconds = total_sec - total_minutes * 60
        Catch ex As Exception

        End Try
        ' The label is written even after an error. Totals not yet computed show as 0.
        Label8.Text = "Total Flashes = " & total_flashes.ToString() & ": " & total_minutes & " Min, " & total_seconds & " Sec"
    End Sub

    ''' <summary>
    ''' Lets only digits and backspace through. Any other key is replaced by the null character, so
    ''' it is not inserted, which also blocks signs and decimal points.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub


    Private Sub TextBox3_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox3.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub


    Private Sub TextBox5_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox5.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub
    ''' <summary>
    ''' One handler serves both the per-flash delay box and the readings-per-point box.
    ''' </summary>
    Private Sub TextBox7_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox7.KeyPress, TextBox8.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub


    Private Sub TextBox4_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox4.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub


    Private Sub TextBox6_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox6.KeyPress
        Select Case e.KeyChar
            Case "0" To "9", ChrW(Keys.Back)
            Case Else : e.KeyChar = Nothing
        End Select
    End Sub

    Private Sub Button5_Click_1(sender As Object, e As EventArgs)
        calc_flashes_and_time()
    End Sub

    ''' <summary>
    ''' Each sweep parameter box recomputes the estimate on every change.
    ''' </summary>
    Private Sub TextBox5_TextChanged(sender As Object, e As EventArgs) Handles TextBox5.TextChanged
        calc_flashes_and_time()
    End Sub

    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        calc_flashes_and_time()
    End Sub

    Private Sub TextBox4_TextChanged(sender As Object, e As EventArgs) Handles TextBox4.TextChanged
        calc_flashes_and_time()
    End Sub

    Private Sub TextBox6_TextChanged(sender As Object, e As EventArgs) Handles TextBox6.TextChanged
        calc_flashes_and_time()
    End Sub

    Private Sub TextBox7_TextChanged(sender As Object, e As EventArgs) Handles TextBox7.TextChanged, TextBox8.TextChanged
        calc_flashes_and_time()
    End Sub

    Private Sub DataGridView2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellContentClick

    End Sub

    ''' <summary>
    ''' Only requests cancellation. DoWork checks CancellationPending at the warm-up and reading
    ''' loops, so a wait or serial read already in progress finishes first.
    ''' </summary>
    Private Sub Button5_Click_2(sender As Object, e As EventArgs) Handles Button5.Click
        BackgroundWorker1.CancelAsync()
        Button5.Enabled = False
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Returns without waiting, so several queued text and colour changes arrive in the order they
    ''' were posted.
    ''' </summary>
    Public Sub SetUIText(ByVal UIObj As Object, ByVal UIText As String)
        Me.BeginInvoke(SetUITextHandle, UIObj, UIText)
    End Sub
    Public Sub SetUITextActual(ByVal UIObj As Object, ByVal UIText As String)
        ' Resolved at run time on the Object, so any control with Text and Update works.
        UIObj.text = UIText
        UIObj.Update()
    End Sub

    Public Sub SetUIBackcolor(ByVal UIObj As Object, ByVal UIBackcolor As Color)
        Me.BeginInvoke(SetUIBackcolorHandle, UIObj, UIBackcolor)
    End Sub
    Public Sub SetUIBackcolorActual(ByVal UIObj As Object, ByVal UIBackcolor As Color)
        UIObj.BackColor = UIBackcolor
        UIObj.Update()
    End Sub

    ''' <summary>
    ''' Invoke waits until the row exists. DoWork depends on this before it reads the row count.
    ''' </summary>
    Public Sub AddDataGridRow(ByVal UIObj As Object)
        Me.Invoke(AddRowHandle, UIObj)
    End Sub
    Public Sub AddRowActual(ByVal UIObj As Object)
        UIObj.Rows.Add()
        UIObj.Update()
    End Sub

    Public Sub EnableObject(ByVal UIObj As Object)
        Me.Invoke(ObjectEnableHandle, UIObj)
    End Sub
    Public Sub ObjectEnableActual(ByVal UIObj As Object)
        UIObj.Enabled = True
        UIObj.Update()
    End Sub

    Public Sub DisableObject(ByVal UIObj As Object)
        Me.Invoke(ObjectDisableHandle, UIObj)
    End Sub
    Public Sub ObjectDisableActual(ByVal UIObj As Object)
        UIObj.Enabled = False
        UIObj.Update()
    End Sub

    Public Sub ClickObject(ByVal UIObj As Object)
        ' The click handler runs on the UI thread, and the worker waits for it to finish.
        Me.Invoke(ObjectClickHandle, UIObj)
    End Sub
    Public Sub ObjectClickActual(ByVal UIObj As Object)
        UIObj.PerformClick()
        UIObj.Update()
    End Sub

    ''' <summary>
    ''' Runs the delay sweep off the UI thread. Warm-up flashes come first. Then, for each Tx delay,
    ''' the code sets MSTD and, for each Rx delay, sets MSRD. It takes the configured number of DFIR
    ''' readings at each pair, and their per-field mean and standard deviation go into a new grid 2
    ''' row.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim cur_tx_delay As Integer
        Dim cur_rx_delay As Integer
        Dim max_value_row As Integer
        ' Bounds of 5 and N make it 6 fields by N+1 readings. Each reading fills one column, and
        ' the extra column stays unused.
        Dim value_array(5, CInt(TextBox8.Text)) As Double 'array of 5 values, for check a multiple times
        Dim final_vals(5) As Double
        Dim final_vals_std_dev(5) As Double

        Dim max_value_calc As Double

        Dim defaultdelay As Integer

        ' The per-flash wait in whole seconds. The text is converted implicitly on assignment.
        defaultdelay = TextBox7.Text
        cancel_delay = False
        Dim datagridrow As Integer = 0

        ' The normal end of the sweep and a cancel put standard_timeout back. The other Exit Subs
        ' and the jump to leave_loop return with long_timeout still set.
        _serialPort.ReadTimeout = long_timeout ' change read error limit
        ' With a period of 0 this only starts the timing clock.
        delay_period(0)
        SetUIText(Label10, "Warming Up Flash Tube")

        ' Warm-up: TextBox9 flashes whose replies are read and discarded, each followed by the
        ' per-flash wait.
        For x = 0 To (CInt(TextBox9.Text) - 1)
            If BackgroundWorker1.CancellationPending Then
                e.Cancel = True
                EnableObject(Button6)
                DisableObject(Button5)
                _serialPort.ReadTimeout = standard_timeout
                Exit Sub
            Else
                _serialPort.WriteLine("DFIR")
                readline = _serialPort.ReadLine()
                If delay_period(defaultdelay) = -1 Then GoTo leave_loop
            End If
        Next

        ' Centre ± half the span, rounded to an Integer. For example, centre 500 and span 25 give
        ' 487.5 and 512.5, which round to 488 and 512.
        Dim Tx_start As Integer = CInt(TextBox1.Text) - (CInt(TextBox3.Text) / 2)
        Dim Tx_end As Integer = CInt(TextBox1.Text) + (CInt(TextBox3.Text) / 2)
        Dim Tx_increment As Integer = CInt(TextBox5.Text)

        ' For example, a centre of 500, span 30 and step 5 visit 485, 490 … 515, seven Tx values.
        For cur_tx_delay = Tx_start To Tx_end Step Tx_increment 'start at 500, for 30 seconds, in 5 msec steps 

            _serialPort.WriteLine("MSTD " & cur_tx_delay.ToString)
            readline = _serialPort.ReadLine()

            ' Any reply without OK stops the sweep as a failure. The grid keeps the rows gathered
            ' so far.
            If readline.Contains("OK") Then ' "OK" 
                SetUIText(Label10, "Tx Delay = " & cur_tx_delay.ToString)
            Else
                SetUIText(Label10, "Error Setting Transmit Delay")
                e.Cancel = True
                EnableObject(Button6)
                DisableObject(Button5)
                SetUIText(Label14, "FAIL- Tx not set ")
                SetUIBackcolor(Label14, failcolor)
                Exit Sub
            End If
            Dim Rx_start As Integer = CInt(TextBox2.Text) - (CInt(TextBox4.Text) / 2)
            Dim Rx_end As Integer = CInt(TextBox2.Text) + (CInt(TextBox4.Text) / 2)
            Dim Rx_increment As Integer = CInt(TextBox6.Text)
            For cur_rx_delay = Rx_start To Rx_end Step Rx_increment

                _serialPort.WriteLine("MSRD " & cur_rx_delay.ToString)
                readline = _serialPort.ReadLine()
                If readline.Contains("OK") Then ' "MRD OK"  ' 
                    SetUIText(Label10, "Rx Delay = " & cur_rx_delay.ToString)
                Else
                    SetUIText(Label10, "Error Setting Receive Delay")
                    e.Cancel = True
                    EnableObject(Button6)
                    DisableObject(Button5)
                    SetUIText(Label14, "FAIL- Rx not set ")
                    SetUIBackcolor(Label14, failcolor)
                    Exit Sub
                End If

                Dim counter As Integer = 0
                For y = 0 To (CInt(TextBox8.Text) - 1)

                    ' On a cancel during readings the code leaves Button5 alone, because
                    ' Button5_Click_2 disabled it when the cancel was requested.
                    If BackgroundWorker1.CancellationPending Then
                        e.Cancel = True
                        EnableObject(Button6)
                        _serialPort.ReadTimeout = standard_timeout
                        Exit Sub
                    Else
                        _serialPort.WriteLine("DFIR")
                        readline = _serialPort.ReadLine()
                        SetUIText(Label10, (y + 1).ToString & ":" & readline)
                        Dim row_entrys() As String
                        ' Each DFIR reply is a comma list, and its fields fill value_array in
                        ' order. A field that is not numeric, or a seventh field, raises an error
                        ' that the Catch reports as FAIL- Fault.
                        row_entrys = Split(readline, ",")
                        counter = 0
                        For Each entry As String In row_entrys
                            'must set this is a numerical value and error check to confirm that
                            Try
                                value_array(counter, y) = entry
                            Catch tryerror As Exception
                                MsgBox(tryerror.Message)
                                e.Cancel = True
                                EnableObject(Button6)
                                DisableObject(Button5)
                                SetUIText(Label14, "FAIL- Fault")
                                SetUIBackcolor(Label14, failcolor)
                                Exit Sub
                            End Try
                            counter = counter + 1
                        Next

                    End If

                    ' The wait is counted from the previous delay_period return, so it covers the
                    ' serial traffic for this reading as well.
                    If delay_period(defaultdelay) = -1 Then GoTo leave_loop 'last Longest undisturbed wait after setting parameters


                Next
                ' Mean of each of the six fields over the N readings.
                For x = 0 To 5
                    final_vals(x) = 0
                    For y = 0 To (CInt(TextBox8.Text) - 1)
                        final_vals(x) = final_vals(x) + value_array(x, y)
                    Next
                    final_vals(x) = final_vals(x) / CInt(TextBox8.Text)
                Next
                For x = 0 To 5
                    final_vals_std_dev(x) = 0
                    For y = 0 To (CInt(TextBox8.Text) - 1)
                        final_vals_std_dev(x) = final_vals_std_dev(x) + ((final_vals(x) - value_array(x, y)) ^ 2)
                    Next
                    ' Divides by N − 1, giving the sample standard deviation.
                    final_vals_std_dev(x) = final_vals_std_dev(x) / (CInt(TextBox8.Text) - 1)
                    final_vals_std_dev(x) = final_vals_std_dev(x) ^ (1 / 2)
                Next
                ' shove in the average values into the table
                AddDataGridRow(DataGridView2)
                ' AddDataGridRow uses Invoke, not BeginInvoke, so the row exists before its index
                ' is taken from Rows.Count. The grid belongs to the UI thread, so the row is filled
                ' and the best row marked there.
                Me.Invoke(Sub()
                    datagridrow = DataGridView2.Rows.Count - 1
                    ' Column 0 shows the row's own index. DoWork later reads max_value_row to find
                    ' the row to program.
                    DataGridView2.Rows(datagridrow).Cells(0).Value = datagridrow
                    DataGridView2.Rows(datagridrow).Cells(1).Value = cur_tx_delay
                    DataGridView2.Rows(datagridrow).Cells(2).Value = cur_rx_delay
                    For x = 0 To 5
                        ' Field x goes to column 2x+3 for its mean and 2x+4 for its standard
                        ' deviation. For example, field 0 goes to columns 3 and 4.
                        DataGridView2.Rows(datagridrow).Cells(2 * x + 3).Value = final_vals(x)
                        DataGridView2.Rows(datagridrow).Cells(2 * x + 4).Value = final_vals_std_dev(x)
                    Next

                    'signal to noise'
                    If DataGridView2.Rows(datagridrow).Cells(4).Value = 0 Then
                        ' A zero spread would divide by zero, so the ratio is fixed at 9999, which
                        ' outranks any ordinary ratio.
                        DataGridView2.Rows(datagridrow).Cells(15).Value = 9999
                    Else
                        ' Signal-to-noise is the mean of field 0 over its standard deviation. For
                        ' example, a mean of 120 and a spread of 4 give 30.
                        DataGridView2.Rows(datagridrow).Cells(15).Value = DataGridView2.Rows(datagridrow).Cells(3).Value / DataGridView2.Rows(datagridrow).Cells(4).Value
                    End If
                    max_value_calc = 0
                    ' Rescans every row after each new one. The comparison is strict, so on a tie
                    ' the earliest row wins, and if no ratio is above 0 row 0 stays the pick.
                    For x As Integer = 0 To datagridrow
                        If DataGridView2.Rows(x).Cells(15).Value > max_value_calc Then
                            max_value_calc = DataGridView2.Rows(x).Cells(15).Value
                            max_value_row = x
                        End If
                    Next
                    ' Only the current best row is highlighted, and every other row is reset to
                    ' white.
                    For x As Integer = 0 To datagridrow
                        If x = max_value_row Then
                            DataGridView2.Rows(x).DefaultCellStyle.BackColor = System.Drawing.Color.LightSkyBlue
                        Else
                            DataGridView2.Rows(x).DefaultCellStyle.BackColor = System.Drawing.Color.White
                        End If
                    Next
                End Sub)

            Next
        Next

        ' Programs the winning Tx and Rx pair into the device. A failed reply only changes the
        ' status text and does not stop the grading below.
        cur_tx_delay = DataGridView2.Rows(max_value_row).Cells(1).Value
        _serialPort.WriteLine("MSTD " & cur_tx_delay.ToString)
        readline = _serialPort.ReadLine()
        If readline.Contains("OK") Then ' "OK" 
            SetUIText(Label10, "Tx Delay = " & cur_tx_delay.ToString)
        Else
            SetUIText(Label10, "Error Setting Transmit Delay")
        End If

        cur_rx_delay = DataGridView2.Rows(max_value_row).Cells(2).Value
        _serialPort.WriteLine("MSRD " & cur_rx_delay.ToString)
        readline = _serialPort.ReadLine()
        If readline.Contains("OK") Then '  "OK"
            SetUIText(Label10, Label10.Text & ", Rx Delay = " & cur_rx_delay.ToString & " have been programmed.")
        Else
            SetUIText(Label10, "Error Setting Transmit Delay")
        End If

        ' The best ratio is compared with the threshold text in TextBox10, which is converted to a
        ' number for the comparison. For example, 30 against "25" gives PASS.
        If DataGridView2.Rows(max_value_row).Cells(15).Value > TextBox10.Text Then
            SetUIText(Label14, "PASS")
            SetUIBackcolor(Label14, passcolor)
        Else
            SetUIText(Label14, "FAIL-Insufficient Signal/Noise")
            SetUIBackcolor(Label14, failcolor)
        End If

        ' Reads every setting back into grid 1, so the MSTD row shows the newly programmed Tx
        ' delay.
        ClickObject(Button2)
        EnableObject(Button6)
        ' Restores the normal read timeout on the normal finish.
        _serialPort.ReadTimeout = standard_timeout

' This point is reached only when delay_period returns -1. It skips re-enabling the buttons and
' restoring the timeout.
leave_loop:

    End Sub

    ''' <summary>
    ''' Keeps grid 2 stretched between Label10 and Label11 and ending 10 pixels above the status
    ''' label Label14.
    ''' </summary>
    Private Sub Diagnostics_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView2.Height = Label14.Top - DataGridView2.Top - 10
        DataGridView2.Width = Label11.Right - Label10.Left
    End Sub

    Private Sub DataGridView1_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick

        ' The battery-type legend shows only while the clicked row's command cell reads MSBT. A
        ' click on a column header has row index -1 and hides it.
        If e.RowIndex >= 0 AndAlso DataGridView1.Rows(e.RowIndex).Cells(0).Value = "MSBT" Then
            Label15_BTT.Show()
        Else
            Label15_BTT.Hide()
        End If
        ' Update and Refresh make the show or hide appear at once.
        Label15_BTT.Update()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Sends SPST and reads one reply line into readline. The reply is not shown anywhere.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click

        _serialPort.WriteLine("SPST")
        readline = _serialPort.ReadLine()

    End Sub


End Class
