' Updates a serial-connected device in two stages from a zip package the user picks. Button3_Click
' chooses the package and enables Button2. Button2_Click unpacks the package into
' app_data_files_location and reads the old version over _serialPort. It then streams the display
' image from the .pdb file through UpdateDisplay, closes the port and passes the .hex file and the
' port name to UpdateMicroChip.UpdateFirmware. All the work runs on the UI thread, so RichTextBox1
' is repainted by hand after each progress message.
Imports System.IO.Ports
Imports System.Threading
Public Class Firmware_Update

    ''' <summary>
    ''' Computes a 16-bit CRC over the first count bytes, with polynomial &amp;H1021 and a start
    ''' value of zero, taking the high bit first. Bits shifted above bit 15 never feed back into the
    ''' low 16 bits, so the final mask gives the true 16-bit value.
    ''' </summary>
    Function calcrc(ByVal data As Byte(), ByVal count As Integer) As Integer
        Dim crc As Integer = &H0
        Dim b, i, j As Integer

        For i = 0 To count - 1
            b = data(i)

            ' The data byte is XORed into the high byte of the running CRC before its eight shift
            ' steps.
            crc = crc Xor (b << 8)
            For j = 0 To &H7
                If ((crc And &H8000) <> 0) Then
                    crc = (crc << 1) Xor &H1021
                Else
                    crc <<= 1
                End If
            Next

        Next
        calcrc = (crc And &HFFFF)
    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim pdb_fname, filedir, zip_filename, hex_filename, zip_fname As String
        Dim last_backslash_location As Integer
        zip_filename = OpenFileDialog2_Firmware.FileName
        ' EndsWith here is case-sensitive, so a name ending in ".ZIP" is rejected.
        If Not zip_filename.EndsWith(".zip") Then
            MsgBox("Invalid File Name")
            Return
        End If
        ' Scans backwards for the last backslash. For "C:\fw\pkg.zip" this gives filedir "C:\fw",
        ' zip_fname "pkg.zip", and the derived names "pkg.pdb" and "pkg.hex".
        last_backslash_location = zip_filename.Length - 1
        Do While last_backslash_location >= 1
            If zip_filename(last_backslash_location) = "\" Then Exit Do
            last_backslash_location -= 1
        Loop
        filedir = zip_filename.Substring(0, last_backslash_location)
        zip_fname = zip_filename.Substring(last_backslash_location + 1, zip_filename.Length - last_backslash_location - 1)
        ' Replace changes every ".zip" in the name, not only the extension.
        pdb_fname = Replace(zip_fname, ".zip", ".pdb")
        hex_filename = Replace(zip_fname, ".zip", ".hex")

        If Not My.Computer.FileSystem.DirectoryExists(app_data_files_location) Then My.Computer.FileSystem.CreateDirectory(app_data_files_location)
        ' Remembers the package folder so that Button3_Click can open the dialog there next time.
        My.Computer.FileSystem.WriteAllText(app_data_files_location + "\firmware_files_location.txt", filedir, False)
        ' The package is unpacked with overwrite into app_data_files_location, where UpdateDisplay
        ' and UpdateFirmware look for the .pdb and .hex files; unzip is waited for.
        Shell("bin\unzip.exe -o " & Chr(34) & OpenFileDialog2_Firmware.FileName & Chr(34) & " -d " & Chr(34) & app_data_files_location & Chr(34), AppWinStyle.MinimizedFocus, True)

        ' Only the port names COM1 through COM9 are accepted.
        If Not (GetSerialPortName() = "COM1" Or GetSerialPortName() = "COM2" Or GetSerialPortName() = "COM3" Or GetSerialPortName() = "COM4" Or GetSerialPortName() = "COM5" Or GetSerialPortName() = "COM6" Or GetSerialPortName() = "COM7" Or GetSerialPortName() = "COM8" Or GetSerialPortName() = "COM9") Then
            MsgBox("Com Port Number too high.  Must be 9 or less.")
            Return
        End If
        Try

            RichTextBox1.Text = "Updating SM3 Firmware" & Chr(10)
            RichTextBox1.Update()

            Try
                ' The version queries run before the display update. A failure here closes the
                ' port and stops the whole process.
                Dim my_text As String = GetSingleResponse("SFCR", "", "")
                ShowInfoLine("Old Firmware Version:" & my_text)
                Thread.Sleep(1000)
                my_text = GetSingleResponse("FIRM", "", "")
                ShowInfoLine(my_text)
                Thread.Sleep(500)
            Catch e1 As Exception
                MsgBox(e1.Message)
                If _serialPort.IsOpen Then _serialPort.Close()
                Return
            End Try

            ' A False result ends the update before the microcontroller step is reached.
            If UpdateDisplay(pdb_fname) = False Then Return
        Catch e2 As Exception
            MsgBox(e2.Message)
            If _serialPort.IsOpen Then _serialPort.Close()
            Return
        End Try

        ' UpdateFirmware gets only the port name, so this form's port is closed first and given time
        ' to be released.
        If _serialPort.IsOpen Then
            _serialPort.Close()
            Thread.Sleep(2000)
        End If

        Thread.Sleep(2000)

        UpdateMicroChip.UpdateFirmware(GetSerialPortName(), app_data_files_location, hex_filename)

        MsgBox("Calibrate the touchscreen and power cycle the device.")


    End Sub
    ''' <summary>
    ''' Streams every file in the .pdb image to the display over the already open _serialPort and
    ''' returns False on a handshake failure, a NAK limit or any exception.
    ''' </summary>
    Public Function UpdateDisplay(pdb_filename As String) As Boolean

        Dim ts_file_array As Byte()
        Dim num_files As Integer
        Dim start_file_addresses(), file_lengths() As Integer

        Thread.Sleep(1000)

        _serialPort.NewLine = Chr(13)

        ' Sends "D" to start the display update, then polls once a second, up to ten times, for
        ' "ff" or "gg" in the reply.
        _serialPort.Write("D", 0, 1)

        ShowInfoLine("Display Code Update Beginning")
        Dim n As Integer = 0
        Dim input_string As String = ""
        For n = 1 To 10
            Thread.Sleep(1000)
            input_string = _serialPort.ReadExisting

            RichTextBox1.Text = RichTextBox1.Text + "." + input_string + Chr(10)
            RichTextBox1.Update()

            If input_string.Contains("ff") Or input_string.Contains("gg") Then Exit For
        Next
        ' n is 11 only when the loop ran through without Exit For, so no readiness text arrived.
        If n > 10 Then
            ShowInfoLine("Displace Code Update Error")
            Return False
        End If

        ShowInfoLine("Uploading New Display-Code")

        Thread.Sleep(1000)

        Try

            ts_file_array = My.Computer.FileSystem.ReadAllBytes(app_data_files_location + "\" + pdb_filename)

            ' The image header holds a big-endian file count at bytes 76–77, followed by 8-byte
            ' entries from byte 78. The first four bytes of each entry are a big-endian start
            ' offset. With bytes 76=0 and 77=3, there are three entries, at 78, 86 and 94.
            num_files = ts_file_array(77) + 256 * ts_file_array(76)

            ShowInfoLine("Updating " & num_files.ToString & " Files, " & ts_file_array.Length.ToString & " bytes")

            ReDim start_file_addresses(num_files)
            ReDim file_lengths(num_files)

            For f As Integer = 0 To num_files - 1

                start_file_addresses(f) = 16777216 * ts_file_array(78 + f * 8) + 65536 * ts_file_array(79 + f * 8) + 256 * ts_file_array(80 + f * 8) + ts_file_array(81 + f * 8)

                ' Each file's length is the distance to the next file's start. For starts of 100
                ' and 400, the first length is 300.
                If f > 0 Then file_lengths(f - 1) = start_file_addresses(f) - start_file_addresses(f - 1)

            Next

            ' Last file size goes to end of file
            file_lengths(num_files - 1) = ts_file_array.Length - start_file_addresses(num_files - 1)

            Dim data_block(128), the_block(133) As Byte
            the_block(0) = 1
            Dim nak_count As Integer = 0

            ' Stale input is dropped, then up to ten bytes are read while waiting for 102 before
            ' blocks are sent.
            _serialPort.ReadExisting()

            For n = 1 To 10
                Dim charbyte As Byte = _serialPort.ReadByte()
                If charbyte = 102 Then Exit For
            Next

            For f As Integer = 0 To num_files - 1

                ShowInfo("Sending File " & f & " - " & file_lengths(f) & " bytes ")
                RichTextBox1.SelectionStart = RichTextBox1.Text.Length
                RichTextBox1.ScrollToCaret()
                RichTextBox1.Update()
                ' The length is rounded up to whole 128-byte blocks. A 300-byte file gives 3
                ' blocks, and bytes 300–383 of the last block are padded with 255.
                Dim blocks As Integer = Math.Ceiling(file_lengths(f) / 128)

                nak_count = 0

                For i As Integer = 0 To blocks - 1

                    ' Only the low byte of the 1-based block number is sent, followed by 255 minus
                    ' it, so the number wraps. Block 1 goes as 1 and 254, and block 256 goes as 0
                    ' and 255.
                    Dim byte_array() As Byte = BitConverter.GetBytes(i + 1)
                    the_block(1) = byte_array(0)
                    the_block(2) = 255 - the_block(1)

                    For j As Integer = 0 To 127
                        If ((i * 128) + j) >= file_lengths(f) Then
                            data_block(j) = 255
                            the_block(3 + j) = data_block(j)
                        Else
                            data_block(j) = ts_file_array(start_file_addresses(f) + (i * 128 + j))
                        End If
                        the_block(3 + j) = data_block(j)
                    Next
                    ' The CRC covers just the 128 data bytes. BitConverter gives low byte first,
                    ' so index 1 (the high byte) is placed before index 0.
                    Dim crc_array = BitConverter.GetBytes(calcrc(data_block, 128))
                    the_block(131) = crc_array(1)
                    the_block(132) = crc_array(0)

                    _serialPort.Write(the_block, 0, 133)

                    If (i Mod 10 = 0) Then ShowInfo(".")

                    Dim charbyte As Byte = _serialPort.ReadByte()

                    ' On 21 the extra reply byte is dropped and the same block is resent. The
                    ' limit of 10 counts for the whole file, not for each block; at the limit the
                    ' update stops as failed.
                    If charbyte = 21 Then
                        _serialPort.ReadByte()

                        nak_count += 1
                        If nak_count = 10 Then
                            ShowInfoLine("Display Code Update Error")
                            Return False
                        Else
                            ' Lowering i cancels the Next increment, so the same block number is
                            ' rebuilt and resent.
                            i -= 1
                        End If
                    End If
                Next i

                ' After the blocks of a file, 22 is sent. A 21 reply lowers f so that the whole
                ' file is sent again, and one more reply byte is always consumed.
                Dim byte_array2(1) As Byte
                byte_array2(0) = 22
                _serialPort.Write(byte_array2, 0, 1)
                Dim charbyte2 As Byte = _serialPort.ReadByte()
                If charbyte2 = 21 Then
                    f -= 1
                End If

                _serialPort.ReadByte()
                ShowInfoLine("")
            Next f

            ' 23 is sent after the last file. After a two-second pause, a fixed eight-byte
            ' sequence follows.
            Dim byte_array1(1) As Byte
            byte_array1(0) = 23

            _serialPort.Write(byte_array1, 0, 1)

            Thread.Sleep(2000)
            ShowInfoLine("Finished Updating Display Code.")

            Dim byte_array3(8) As Byte
            byte_array3(0) = 232
            byte_array3(1) = 231
            byte_array3(2) = 230
            byte_array3(3) = 229
            byte_array3(4) = 228
            byte_array3(5) = 227
            byte_array3(6) = 226
            byte_array3(7) = 225

            _serialPort.Write(byte_array3, 0, 8)

        Catch e As Exception
            MsgBox(e.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the zip picker at the last saved folder, or at "c:\" if none has been saved. Button2
    ''' is enabled only when a file is chosen.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If My.Computer.FileSystem.FileExists(app_data_files_location + "\firmware_files_location.txt") Then
            OpenFileDialog2_Firmware.InitialDirectory = My.Computer.FileSystem.ReadAllText(app_data_files_location + "\firmware_files_location.txt")
        Else
            OpenFileDialog2_Firmware.InitialDirectory = "c:\"
        End If

        OpenFileDialog2_Firmware.Filter = ("Zip Files (*.zip)|*.zip")

        OpenFileDialog2_Firmware.FileName = ""

        If OpenFileDialog2_Firmware.ShowDialog() = DialogResult.OK Then

            RichTextBox1.Text = RichTextBox1.Text + OpenFileDialog2_Firmware.FileName + Chr(13)

            Button2.Enabled = True
        Else
            Button2.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Appends a line and scrolls to the end. Update() forces a repaint, because the serial work
    ''' blocks the UI thread.
    ''' </summary>
    Sub ShowInfoLine(text As String)
        RichTextBox1.Text = RichTextBox1.Text + text + Chr(10)
        RichTextBox1.SelectionStart = RichTextBox1.Text.Length
        RichTextBox1.ScrollToCaret()
        RichTextBox1.Update()
    End Sub

    ''' <summary>
    ''' Like ShowInfoLine, but adds no line break and does not scroll, so dots and file headers stay
    ''' on one line.
    ''' </summary>
    Sub ShowInfo(text As String)
        RichTextBox1.Text = RichTextBox1.Text + text
        RichTextBox1.SelectionStart = RichTextBox1.Text.Length
        RichTextBox1.Update()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
