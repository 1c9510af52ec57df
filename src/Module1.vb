' Shared application state lives here, along with the serial link to the connected instrument.
' openserialport creates the port once with fixed settings, opens it and flushes it. It then asks
' for the model with MODL and keeps the link only if the reply names the expected instrument,
' which also sets the Qd and Color capability flags. GetSingleResponse, GetSingleResponseNoOpen
' and GetMultiResponse all send a four-character command with up to two comma-separated arguments,
' then read CRLF-terminated lines until an OK line. GetRecordHeaders turns the instrument's
' comma-separated column list into parallel per-column arrays, and Read_Last_Serial_Port picks a
' saved port while filling the port dialog.
Imports System.Threading
Imports System.IO.Ports


Module Module1
    ''' <summary>
    ''' Set only by a successful openserialport and cleared when the model check fails; while empty,
    ''' openserialport falls back to Read_Last_Serial_Port.
    ''' </summary>
    Private serialPortName_ As String = ""

    Public log_info_string As String  'log info stings are pre-pended to each respone so that info can be logged even if the ourput of the function does not include the arguments used to form theh call
    ''' <summary>
    ''' Created on the first openserialport call; closeserialport reads IsOpen on it, so it must not
    ''' be called before then.
    ''' </summary>
    Public _serialPort As SerialPort
    Public dragging As Boolean = False
    Public filegridwidth As Integer = 240
    Public app_path As String
    ''' <summary>
    ''' Read_Last_Serial_Port looks for serial_port.txt in this folder.
    ''' </summary>
    Public app_data_files_location As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\ElteFen\Stripemaster3"
    Public datagridobject
    Public filegridobject
    Public MAXNUMFILES As Integer = 50
    Public MAXPOSSIBLEFILEHEADERROWS As Integer = 100
    Public MAXPOSSIBLERECORDHEADERCOLUMNS As Integer = 50
    Public numberoffilerows As Integer = 44
    Public asset_starting_row As Integer = 24
    Public standard_comment_starting_row As Integer = 32
    ''' <summary>
    ''' Upper bound 50 gives 51 slots, indexes 0 to 50; GetRecordHeaders fills these five arrays
    ''' together, so index i in each describes the same column.
    ''' </summary>
    Public recordHeaderNames(MAXPOSSIBLERECORDHEADERCOLUMNS) As String
    Public columntooltip(MAXPOSSIBLERECORDHEADERCOLUMNS) As String
    Public columnsorttype(MAXPOSSIBLERECORDHEADERCOLUMNS) As Type
    Public dbf_field_name(MAXPOSSIBLERECORDHEADERCOLUMNS) As String
    Public dbf_field_length(MAXPOSSIBLERECORDHEADERCOLUMNS) As Integer
    Public files_to_upload(MAXNUMFILES) As Integer
    ''' <summary>
    ''' Milliseconds; standard_timeout becomes the port's ReadTimeout, so each ReadTo waits up to 1
    ''' s before throwing TimeoutException.
    ''' </summary>
    Public standard_timeout As Integer = 1000
    Public medium_timeout As Integer = 2000
    Public long_timeout As Integer = 10000
    ''' <summary>
    ''' SMConnected and SMModel_ are written by openserialport; SMModel_ holds the raw MODL reply or
    ''' "Not Connected".
    ''' </summary>
    Private SMConnected As Boolean = False
    Private SMModel_ As String = ""
    Public SM3ColorCapable As Boolean = False
    Public SM3QdCapable As Boolean = False
    ''' <summary>
    ''' Sum of dbf_field_length over the current columns, recomputed at the end of each
    ''' GetRecordHeaders call.
    ''' </summary>
    Public shapefile_record_length As Integer
    ''' <summary>
    ''' Column count from the last GetRecordHeaders call, read through getnumdatacolumns.
    ''' </summary>
    Private numrecorddatacolumns_ = 0
    ''' <summary>
    ''' Pause after each command is sent, and between OK reads, before reading the port.
    ''' </summary>
    Private MINRESPONSETIME_MS = 35
    ''' <summary>
    ''' The OK search loops run 0 To 10, so they make up to 11 line reads.
    ''' </summary>
    Private SEARCHFOROKATTEMPTS = 10
    ''' <summary>
    ''' When True, GetRecordHeaders uses its built-in column list instead of asking the instrument.
    ''' </summary>
    Public sim As Boolean = True      'sim is true if no physica; instrument is connected


    Public Function GetSerialPortName() As String
        Return serialPortName_
    End Function

    Public Function getnumdatacolumns() As Integer
        Return numrecorddatacolumns_
    End Function

    Public Function GetModelType() As String
        Return SMModel_
    End Function

    ''' <summary>
    ''' Errors from Close are swallowed, so the result is True whether or not the port was open or
    ''' closed cleanly.
    ''' </summary>
    Public Function closeserialport() As Boolean
        If (_serialPort.IsOpen = True) Then
            Try
                _serialPort.Close()
            Catch ex As Exception
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True if the port is open and identified, False if opening or identification failed;
    ''' an empty portname uses the saved port, or "COM0" if none matches.
    ''' </summary>
    Public Function openserialport(Optional portname As String = "") As Boolean
        If (portname = "") Then
            portname = Read_Last_Serial_Port()
        End If

        If (_serialPort Is Nothing) Then
            _serialPort = New SerialPort()

            ' These settings are applied only when the port object is first created; later calls
            ' keep them.
            _serialPort.Encoding = System.Text.Encoding.Default

            _serialPort.BaudRate = 115200
            _serialPort.Parity = Parity.None
            _serialPort.DataBits = 8
            _serialPort.StopBits = StopBits.One
            _serialPort.Handshake = Handshake.None
            _serialPort.WriteTimeout = 750
            _serialPort.ReadTimeout = standard_timeout
            _serialPort.NewLine = vbCrLf
        End If


        ' An already open port skips opening and the model query entirely, but portname is still
        ' stored as the current name and True is returned.
        If (_serialPort.IsOpen = False) Then
            Try
                ' PortName may only be changed while the port is closed, which is why it is set
                ' inside this branch.
                _serialPort.PortName = portname
                _serialPort.Open()
                'always flush the serial port.  Send a bogus command then discard the input buffer

                _serialPort.WriteLine("")
                Thread.Sleep(200)
                _serialPort.DiscardInBuffer()

                ' The NoOpen variant is used because the port is already open here, and
                ' serialPortName_ has not yet been updated.
                Dim resp = GetSingleResponseNoOpen("MODL", "?")
                ' Any reply without the expected model text, including "Error" or "ERROR", closes
                ' the port and marks the instrument as not connected.
                If (Not resp.Contains("Stripemaster 3")) Then
                    _serialPort.Close()
                    serialPortName_ = ""
                    SMConnected = False
                    SMModel_ = "Not Connected"
                    Return False
                End If
                SMModel_ = resp

                SMConnected = True
                ' Capabilities come from substrings of the model reply: "Qd" enables Qd and
                ' "Color" enables colour.
                If (resp.Contains("Qd")) Then
                    SM3QdCapable = True
                Else
                    SM3QdCapable = False
                End If

                If (resp.Contains("Color")) Then
                    SM3ColorCapable = True
                Else
                    SM3ColorCapable = False
                End If
            Catch ex As Exception
                ' Any exception closes the port quietly; serialPortName_ and the model state keep
                ' their previous values.
                Try
                    _serialPort.Close()
                Catch ioex As Exception


                End Try
                Return False
            End Try

        End If
        serialPortName_ = portname

        Return True
    End Function

    'This routine opens the serial port, writes the command, and gets a single response
    Public Function GetSingleResponse(command As String, Optional arg1 As String = "", Optional arg2 As String = "") As String
        ' Sends COMMAND, COMMAND,arg1 or COMMAND,arg1,arg2 then CRLF, and arg2 is ignored when
        ' arg1 is empty; for example ("MODL", "?") sends "MODL,?" followed by CRLF.
        Dim response As String
        Try
            ' The return value is not checked; if opening failed, the Write below throws and the
            ' result is "ERROR".
            openserialport(serialPortName_)
            _serialPort.DiscardInBuffer()
            _serialPort.DiscardOutBuffer()
            ' A command shorter than four characters makes Substring throw, which also yields
            ' "ERROR".
            _serialPort.Write(command.Substring(0, 4))
            If (arg1.Length < 1) Then
                _serialPort.WriteLine("")
            Else
                _serialPort.Write("," & arg1)
                If (arg2.Length < 1) Then
                    _serialPort.WriteLine("")
                Else
                    _serialPort.WriteLine("," & arg2)
                End If
            End If
            Thread.Sleep(MINRESPONSETIME_MS)

            ' The first line is the data line; every copy of the command text is removed from it
            ' and leading spaces are trimmed, so "MODL X" becomes "X".
            response = _serialPort.ReadTo(vbCrLf)
            response = LTrim(Replace(response, command, "", 1, -1, CompareMethod.Binary))
            Dim found_ok As Boolean = False
            ' Lines after the data line are read until one contains "OK"; a read timeout throws
            ' and returns "ERROR" rather than "Error".
            For i = 0 To SEARCHFOROKATTEMPTS Step 1
                If (_serialPort.ReadTo(vbCrLf).Contains("OK")) Then
                    found_ok = True
                    Exit For
                End If
                Thread.Sleep(MINRESPONSETIME_MS)
            Next
            _serialPort.DiscardInBuffer()
            ' "Error" means 11 lines arrived without OK, while "ERROR" from the Catch means a step
            ' threw, such as a timeout; the two differ only in case.
            If (Not found_ok) Then
                Return "Error"
            End If
            ' A data line that is empty after the echo is removed means the command returns no
            ' value, so "OK" stands in for it.
            If (response.Length = 0) Then
                Return "OK"
            Else
                Return response
            End If

        Catch
            response = "ERROR"
        End Try
        Return response
    End Function

    'This routine does not open the serial port.  It writes the command to the already open serial port
    'and gets a single response.
    Public Function GetSingleResponseNoOpen(command As String, Optional arg1 As String = "", Optional arg2 As String = "") As String
        ' Uses the same framing and OK search as GetSingleResponse but never opens the port, so
        ' _serialPort must already exist and be open, or the call returns "ERROR".
        Dim response As String
        Try
            _serialPort.DiscardInBuffer()
            _serialPort.DiscardOutBuffer()
            _serialPort.Write(command.Substring(0, 4))
            If (arg1.Length < 1) Then
                _serialPort.WriteLine("")
            Else
                _serialPort.Write("," & arg1)
                If (arg2.Length < 1) Then
                    _serialPort.WriteLine("")
                Else
                    _serialPort.WriteLine("," & arg2)
                End If
            End If
            Thread.Sleep(MINRESPONSETIME_MS)

            response = _serialPort.ReadTo(vbCrLf)
            response = LTrim(Replace(response, command, "", 1, -1, CompareMethod.Binary))
            Dim found_ok As Boolean = False
            For i = 0 To SEARCHFOROKATTEMPTS Step 1
                If (_serialPort.ReadTo(vbCrLf).Contains("OK")) Then
                    found_ok = True
                    Exit For
                End If
                Thread.Sleep(MINRESPONSETIME_MS)
            Next
            _serialPort.DiscardInBuffer()
            If (Not found_ok) Then
                Return "Error"
            End If
            If (response.Length = 0) Then
                Return "OK"
            Else
                Return response
            End If

        Catch
            response = "ERROR"
        End Try
        Return response
    End Function

    'This routine opens the serial port, writes the command, and gets a multiple responses

    Public Function GetMultiResponse(command As String, Optional arg1 As String = "", Optional arg2 As String = "") As String()
        ' Returns every line before the OK line, with the command echo removed from the first line
        ' only.
        Dim i As Integer
        ' Holds MAXPOSSIBLEFILEHEADERROWS + 1 (101) lines. If an exception occurs, {"ERROR"} is
        ' returned in its place.
        Dim response(0 To MAXPOSSIBLEFILEHEADERROWS) As String


        Try
            openserialport(serialPortName_)
            _serialPort.DiscardInBuffer()
            _serialPort.DiscardOutBuffer()
            _serialPort.Write(command.Substring(0, 4))
            If (arg1.Length < 1) Then
                _serialPort.WriteLine("")
            Else
                _serialPort.Write("," & arg1)
                If (arg2.Length < 1) Then
                    _serialPort.WriteLine("")
                Else
                    _serialPort.WriteLine("," & arg2)
                End If
            End If
            Thread.Sleep(MINRESPONSETIME_MS)

            'Get the reminaing Messages
            For i = 0 To MAXPOSSIBLEFILEHEADERROWS Step 1

                response(i) = _serialPort.ReadTo(vbCrLf)
                If (i = 0) Then
                    response(0) = LTrim(Replace(response(0), command, "", 1, -1, CompareMethod.Binary))
                End If

                ' Unlike the single-response methods, only a line that starts with "OK" ends the
                ' reply here.
                If (response(i).StartsWith("OK")) Then 'look for multi-responses
                    'Get the Ok and toss it
                    Exit For
                End If
            Next
            If (i > 0) Then
                ' After Exit For, i points at the OK line, so trimming to i - 1 keeps only the
                ' lines before it. If the first line is OK, the reply has no lines.
                ReDim Preserve response(i - 1)
            Else
                response = New String() {}
            End If

        Catch
            ' As in GetSingleResponse, "ERROR" means some step threw.
            response = New String() {"ERROR"}
        End Try
        Return response
    End Function

    ''' <summary>
    ''' Returns the number of columns, and fills the per-column arrays, numrecorddatacolumns_ and
    ''' shapefile_record_length.
    ''' </summary>
    Public Function GetRecordHeaders() As Integer
        Dim Rh_string As String

        If (Not sim) Then
            ' A failed request returns "Error", "ERROR" or "OK", which then becomes a single
            ' column with only a String sort type.
            Rh_string = GetSingleResponse("OFRS")
        Else
            Rh_string = "Record #,Date-Time,Latitude,Longitude,Accuracy (m),Temp,RH,LOR,Lane #,LOR-Side,Assets,Stripe Width,Retro Reading,Retro Std. Deviation,Retro Pass or Fail,Retro Pass/Fail Limit Value,Qd Reading,Qd Std. Deviation,Qd Pass or Fail,Qd Pass/Fail Limit Value,CIE1931 x,CIE1931 y,Color Pass or Fail,Color Name,Std Comments,User Comment"
        End If

        Dim Rh_names() As String
        Rh_names = Split(Rh_string, ",")
        Dim i As Integer
        ' More than 51 names would index past the arrays and throw, because this method has no
        ' Try.
        For i = 0 To Rh_names.Length - 1 Step 1
            recordHeaderNames(i) = Rh_names(i)
            ' Names are matched by prefix, so the order of these tests matters wherever one name
            ' is a prefix of another.
            If (Rh_names(i).StartsWith("Record #")) Then
                columnsorttype(i) = GetType(Integer)
                columntooltip(i) = "Record Number"
                dbf_field_name(i) = "Meas_Num"
                dbf_field_length(i) = 4
            ElseIf (Rh_names(i).StartsWith("Date")) Then
                columnsorttype(i) = GetType(DateTime)
                columntooltip(i) = "Date & Time, expressed as MM/DD/YY HH:MM:SS"
                dbf_field_name(i) = "DateTime"
                dbf_field_length(i) = 25
            ElseIf (Rh_names(i).StartsWith("Latitude")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Latitude"
                dbf_field_name(i) = "Latitude"
                dbf_field_length(i) = 11
            ElseIf (Rh_names(i).StartsWith("Longitude")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Longitude"
                dbf_field_name(i) = "Longitude"
                dbf_field_length(i) = 11
            ElseIf (Rh_names(i).StartsWith("Accuracy")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Estimated Gps Accuracy Error in Meters"
                dbf_field_name(i) = "Accuracy"
                dbf_field_length(i) = 4
            ElseIf (Rh_names(i).StartsWith("Temp")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Temperature"
                dbf_field_name(i) = "Temp"
                dbf_field_length(i) = 5
            ElseIf (Rh_names(i).StartsWith("RH")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Relative Humidity"
                dbf_field_name(i) = "RH"
                dbf_field_length(i) = 2
            ElseIf (Rh_names(i).StartsWith("LOR-Side")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Location on Road, Side"
                dbf_field_name(i) = "LOR_Side"
                dbf_field_length(i) = 5
            ElseIf (Rh_names(i).StartsWith("Lane")) Then
                columnsorttype(i) = GetType(Integer)
                columntooltip(i) = "Lane Number"
                dbf_field_name(i) = "Lane_Num"
                dbf_field_length(i) = 2
            ElseIf (Rh_names(i).StartsWith("LOR")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Location on Road"
                dbf_field_name(i) = "LOR"
                dbf_field_length(i) = 22
            ElseIf (Rh_names(i).StartsWith("Assets")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Assets"
                dbf_field_name(i) = "Assets"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Stripe Width")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Stripe Width"
                dbf_field_name(i) = "Strp_Width"
                dbf_field_length(i) = 4
            ElseIf (Rh_names(i).StartsWith("Retro Reading")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Retro Reading"
                dbf_field_name(i) = "Retro_Rdn"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Retro Std. Deviation")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Retro Measurement Standard Deviation"
                dbf_field_name(i) = "Retro_Sdv"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Retro Pass or Fail")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Retro Pass or Fail"
                dbf_field_name(i) = "Retro_PF"
                dbf_field_length(i) = 4
            ElseIf (Rh_names(i).StartsWith("Retro Pass/Fail Limit Value")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Value Used to Determine if this Retro Reading Passes or Fails"
                dbf_field_name(i) = "Ret_PF_Lim"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Qd Reading")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Qd Reading"
                dbf_field_name(i) = "Qd_Rdn"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Qd Std. Deviation")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Qd Measurement Standard Deviation"
                dbf_field_name(i) = "Qd_Sdv"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("Qd Pass or Fail")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Qd Pass or Fail"
                dbf_field_name(i) = "Qd_PF"
                dbf_field_length(i) = 4
            ElseIf (Rh_names(i).StartsWith("Qd Pass/Fail Limit Value")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "Value Used to Determine if this Qd Reading Passes or Fails"
                dbf_field_name(i) = "Qd_PF_Lim"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("CIE1931 x")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "CIE1931 x color coordiante"
                dbf_field_name(i) = "CIE1931_x"
                dbf_field_length(i) = 5
            ElseIf (Rh_names(i).StartsWith("CIE1931 y")) Then
                columnsorttype(i) = GetType(Double)
                columntooltip(i) = "CIE1931 y color coordinate"
                dbf_field_name(i) = "CIE1931_y"
                dbf_field_length(i) = 5
            ElseIf (Rh_names(i).StartsWith("Color Pass or Fail")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Color Pass or Fail"
                dbf_field_name(i) = "Clr_PF"
                dbf_field_length(i) = 2
            ElseIf (Rh_names(i).StartsWith("Color Name")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Color Matrix Used"
                dbf_field_name(i) = "Clr_Matrix"
                dbf_field_length(i) = 15
            ElseIf (Rh_names(i).StartsWith("Std Comments")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "Standard Comments"
                dbf_field_name(i) = "Std_Coms"
                dbf_field_length(i) = 8
            ElseIf (Rh_names(i).StartsWith("User Comment")) Then
                columnsorttype(i) = GetType(String)
                columntooltip(i) = "User Comment"
                dbf_field_name(i) = "User_Com"
                dbf_field_length(i) = 22
            Else
                columnsorttype(i) = GetType(String)
            End If

        Next

        numrecorddatacolumns_ = Rh_names.Length
        ' Adds up the dbf lengths; for the 26 built-in columns the total is 216.
        shapefile_record_length = 0
        For j As Integer = 0 To numrecorddatacolumns_ - 1 Step 1
            shapefile_record_length = shapefile_record_length + dbf_field_length(j)
        Next

        Return Rh_names.Length
    End Function

    ''' <summary>
    ''' Reverses the array in place and returns the same array; it needs at least one element,
    ''' because an empty array makes the first access throw IndexOutOfRangeException.
    ''' </summary>
    Public Function ReverseBytes(inArray As Byte()) As Byte()
        Dim temp As Byte

        Dim highPtr As Integer = inArray.Length - 1
        Dim i As Integer
        ' The loop bound is taken once from the starting highPtr; for length 4 it swaps 0 with 3
        ' and 1 with 2, and for length 5 the last pass swaps index 2 with itself.
        For i = 0 To highPtr \ 2 Step 1
            temp = inArray(i)
            inArray(i) = inArray(highPtr)
            inArray(highPtr) = temp
            highPtr = highPtr - 1
        Next

        Return inArray
    End Function

    ''' <summary>
    ''' Also refreshes the port dialog: its label is blanked, the list is refilled with the ports
    ''' present now, and the saved port is checked.
    ''' </summary>
    Public Function Read_Last_Serial_Port() As String
        Dim str As String = app_data_files_location & "\serial_port.txt"
        Dim serial_port_ok As Boolean = False
        Dim s_port_name As String = "COM0"
        Com_Port_Dialog.Label2.Text = " "

        'First read all the available serial ports and update the dialog com_p0rt_list box to be all the available
        'serial ports.
        Dim n As String
        Dim SerialPorts As String()

        ' Get The Names of all the ports
        SerialPorts = SerialPort.GetPortNames()
        'list the serial port names in the dialog box
        Com_Port_Dialog.Com_Port_List.Items.Clear()

        ' The ports are added first, so the saved names read below can be matched against ports
        ' that actually exist.
        For Each n In SerialPorts
            Com_Port_Dialog.Com_Port_List.Items.Add(n)

        Next n

        'Now read the file to see if there's a saved serial port and set that one checked if avaliaable

        If My.Computer.FileSystem.FileExists(str) Then
            ' Each line of serial_port.txt is split on commas, and every field is tried as a port
            ' name.
            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(str)
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(",")


                While Not MyReader.EndOfData
                    Try

                        Dim currentRow As String() = MyReader.ReadFields()
                        For Each currentField As String In currentRow
                            ' Every field that names a listed port gets checked, and the last such
                            ' field becomes the returned port.
                            If (Com_Port_Dialog.Com_Port_List.Items.Contains(currentField)) Then
                                Com_Port_Dialog.Com_Port_List.SetItemChecked(Com_Port_Dialog.Com_Port_List.Items.IndexOf(currentField), True)
                                s_port_name = currentField
                                serial_port_ok = True
                            End If

                        Next
                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        ' A malformed line is reported and skipped, and reading goes on with the
                        ' next line.
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                    End Try
                End While
            End Using
        End If
        'if there's no saved com port fall back to COM0
        If (serial_port_ok = False) Then
            ' Returns "COM0" when the file is missing or none of its names matches a port that is
            ' present.
            s_port_name = "COM0"
        End If

        Return s_port_name

    End Function


End Module
