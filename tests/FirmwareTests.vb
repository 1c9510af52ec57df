Imports System.IO

Public Class FirmwareTests
    ' An Intel HEX record with its checksum.
    Private Shared Function Record(type As Integer, address As Integer, ParamArray data As Byte()) As String
        Dim bytes = New Byte() {CByte(data.Length), CByte(address >> 8), CByte(address And 255), CByte(type)}.Concat(data).ToArray()
        ' The checksum makes all bytes of the record sum to 0 mod 256: Record(1, 0) has bytes 00
        ' 00 00 01, sum 1, checksum FF, giving :00000001FF.
        Dim checksum = (256 - (bytes.Sum(Function(b) CInt(b)) And 255)) And 255
        Return ":" & String.Concat(bytes.Select(Function(b) b.ToString("X2"))) & checksum.ToString("X2")
    End Function

    ' Four instructions, each three bytes and a zero high byte, starting with the value given.
    Private Shared Function Code(first As Byte) As Byte()
        ' Code(&H10) gives 10 11 12 00 14 15 16 00 18 19 1A 00 1C 1D 1E 00.
        Return Enumerable.Range(0, 16).Select(Function(i) CByte(If(i Mod 4 = 3, 0, first + i))).ToArray()
    End Function

    Private Shared Function WriteHex(folder As String, ParamArray records As String()) As String
        File.WriteAllText(Path.Combine(folder, "fw.hex"), String.Join(vbCrLf, records) & vbCrLf)
        ' Only the bare name is returned; callers join it to the folder or pass the folder
        ' alongside it.
        Return "fw.hex"
    End Function

    ' Two data records in different 512-byte blocks, out of address order.
    Private Shared Function TwoBlockHex(folder As String) As String
        ' Record(4, 0, 0, 0) is :020000040000FA, which sets the upper 16 address bits to zero.
        Return WriteHex(folder, Record(4, 0, 0, 0), Record(0, &H4200, Code(&H40)), Record(0, &H4000, Code(&H10)), Record(1, 0))
    End Function

    ' A display-code package: the file count at 76, then a start offset for each file.
    Private Shared Sub WritePdb(fileName As String, ParamArray sizes As Integer())
        Dim header(95) As Byte
        ' The count goes in index 77 with index 76 left zero; each start is stored as four bytes,
        ' reversed so the most significant comes first on a little-endian machine, in slots 8
        ' bytes apart from index 78.
        header(77) = CByte(sizes.Length)
        Dim start = header.Length
        For f = 0 To sizes.Length - 1
            BitConverter.GetBytes(start).Reverse().ToArray().CopyTo(header, 78 + f * 8)
            start += sizes(f)
        Next
        File.WriteAllBytes(fileName, header.Concat(Enumerable.Range(0, start - header.Length).Select(Function(i) CByte(i Mod 200))).ToArray())
    End Sub

    Private Shared Function ComPortLink() As String
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Return Path.Combine(Environment.CurrentDirectory, "COM3")
    End Function

    <Fact>
    Public Sub CalcrcIsCrc16Xmodem()
        Dim form As New Firmware_Update()
        Assert.Equal(&H31C3, form.calcrc(Text.Encoding.ASCII.GetBytes("123456789"), 9))
        Assert.Equal(0, form.calcrc(New Byte(127) {}, 128))
    End Sub

    <Fact>
    Public Sub ValidateHexFileChecksRecordsAndEnd()
        Dim folder = FreshProgram()
        Dim hex = Path.Combine(folder, TwoBlockHex(folder))
        Assert.True(UpdateMicroChip.ValidateHEXFile(hex))

        ' The extended address record ends in FB, while its bytes sum to 6 and need FA.
        File.WriteAllText(hex, ":020000040000FB" & vbCrLf & Record(1, 0) & vbCrLf)
        Dim message = Click("OK")
        Assert.False(UpdateMicroChip.ValidateHEXFile(hex))
        Assert.Equal("Invalid Checksum in HEX fILE", message())

        ' Data with no type 1 end record.
        File.WriteAllText(hex, Record(0, &H4000, Code(1)) & vbCrLf)
        message = Click("OK")
        Assert.False(UpdateMicroChip.ValidateHEXFile(hex))
        Assert.Equal("Invalid Ending of HEX fILE", message())
    End Sub

    <Fact>
    Public Sub ImportWritesEachBlockToProgmem()
        Dim folder = FreshProgram()
        Dim pic = UpdateMicroChip.GetPicBoot_PIC24EP256GU810()
        Dim message = Click("OK")
        Dim imported = UpdateMicroChip.ImportP24HEXFile(folder, TwoBlockHex(folder), "progmem", pic)
        ' Nothing returned means that no message box opened during the import.
        Assert.Null(message())
        Assert.True(imported)
        message = Click("OK")
        Dim progmem = File.ReadAllLines(Path.Combine(folder, "progmem"))
        Assert.Equal(64, progmem.Length)
        Assert.StartsWith("004000 10 11 12 00 14 15 16 00 ", progmem(0))
        Assert.StartsWith("004010 FF FF FF 00 ", progmem(1))
        Assert.StartsWith("004200 40 41 42 00 ", progmem(32))

        ' A single data record.
        Assert.True(UpdateMicroChip.ImportP24HEXFile(folder, WriteHex(folder, Record(4, 0, 0, 0), Record(0, &H4010, Code(&H20)), Record(1, 0)), "progmem", pic))
        progmem = File.ReadAllLines(Path.Combine(folder, "progmem"))
        ' A single record at 0x4010 fills only the block at 0x4000 and lands on its second line.
        Assert.Equal(32, progmem.Length)
        Assert.StartsWith("004010 20 21 22 00 ", progmem(1))
        Assert.Null(message())
    End Sub

    <Fact>
    Public Sub UpdateFirmwareWritesAndVerifiesEachBlock()
        Dim folder = FreshProgram()
        Dim message = Click("OK")
        ' A block past the chip's memory fails to write, and the port is given back for the next try.
        Assert.False(UpdateMicroChip.UpdateFirmware("COM3", folder, WriteHex(folder, Record(4, 0, 0, 6), Record(0, 0, Code(1)), Record(1, 0))))
        ' Extended address 6 places the data at byte address 0x60000.
        Assert.Contains("Write Error", Stripemaster.My.MyProject.Forms.Firmware_Update.RichTextBox1.Text)
        ' Cleared so that the checks below see only the second run.
        Stripemaster.My.MyProject.Forms.Firmware_Update.RichTextBox1.Clear()
        Dim updated = UpdateMicroChip.UpdateFirmware("COM3", folder, TwoBlockHex(folder))
        Assert.Null(message())
        Assert.True(updated)
        Dim shown = Stripemaster.My.MyProject.Forms.Firmware_Update.RichTextBox1.Text
        Assert.Contains("Bootloader Version=v1.4", shown)
        ' Each block is logged at half its HEX byte address: 0x4000 shows as 0x2000 and 0x4200 as
        ' 0x2100.
        Assert.Contains("Writing: 0x2000" & vbLf, shown)
        Assert.Contains("Writing: 0x2100" & vbLf, shown)
        Assert.DoesNotContain("Error", shown)
        Assert.EndsWith("The MCU has successfully been updated." & vbLf, shown)
    End Sub

    <Fact>
    Public Sub UpdateDisplaySendsEachFileOfThePdb()
        Dim folder = FreshProgram()
        WritePdb(Path.Combine(folder, "fw.pdb"), 300, 200)
        Using instrument As New InstrumentStandIn(ComPortLink())
            Assert.True(Module1.openserialport("COM3"))
            Module1.GetSingleResponse("FIRM")
            Dim form As New Firmware_Update()
            Dim message = Click("OK")
            Assert.True(form.UpdateDisplay("fw.pdb"))
            Assert.Null(message())
            instrument.WaitFor("display code received")
            Assert.Equal({"file 0: 300 bytes", "file 1: 200 bytes", "display code received: 2 files"},
                         instrument.Lines().Where(Function(l) l.StartsWith("file") OrElse l.StartsWith("display")))
            Assert.Contains("Finished Updating Display Code.", form.RichTextBox1.Text)
        End Using

        ' Ten frames of one file rejected stop the update as failed.
        Module1.closeserialport()
        Using instrument As New InstrumentStandIn(ComPortLink(), garbledFrames:=10)
            Assert.True(Module1.openserialport("COM3"))
            Module1.GetSingleResponse("FIRM")
            Dim form As New Firmware_Update()
            Assert.False(form.UpdateDisplay("fw.pdb"))
            Assert.EndsWith("Display Code Update Error" & vbLf, form.RichTextBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateFirmwareRefusesOtherNamesAndPorts()
        FreshProgram()
        Dim form = Stripemaster.My.MyProject.Forms.Firmware_Update
        form.Show()
        form.Button2.Enabled = True   ' as after Open Update File
        form.OpenFileDialog2_Firmware.FileName = "\tmp\fw.txt"
        Dim message = Click("OK")
        form.Button2.PerformClick()
        Assert.Equal("Invalid File Name", message())
        Using instrument As New InstrumentStandIn()
            Assert.True(Module1.openserialport(InstrumentStandIn.Port))
            form.OpenFileDialog2_Firmware.FileName = "\tmp\none\fw.zip"
            message = Click("OK")
            form.Button2.PerformClick()
            Assert.Equal("Com Port Number too high.  Must be 9 or less.", message())
            Assert.DoesNotContain("< SFCR", instrument.Lines())
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub UpdateFirmwareRunsFromOpenUpdateFileToTheMicrocontroller()
        Dim folder = FreshProgram()
        Dim package = Path.Combine(Path.GetTempPath(), "sm-package-" & Guid.NewGuid().ToString("N"))
        Dim contents = Directory.CreateDirectory(Path.Combine(package, "contents")).FullName
        WritePdb(Path.Combine(contents, "fw.pdb"), 300, 200)
        TwoBlockHex(contents)
        Dim zip = Path.Combine(package, "fw.zip")
        ' The zip holds fw.pdb and fw.hex at its top level.
        Compression.ZipFile.CreateFromDirectory(contents, zip)
        Using instrument As New InstrumentStandIn(ComPortLink())
            Assert.True(Module1.openserialport("COM3"))
            Dim form = Stripemaster.My.MyProject.Forms.Firmware_Update
            form.Show()
            AnswerFile(form.OpenFileDialog2_Firmware, zip)
            form.Button3.PerformClick()
            Assert.True(form.Button2.Enabled)
            Assert.Contains(zip, form.RichTextBox1.Text)

            ' The package path as Windows gives it.
            form.OpenFileDialog2_Firmware.FileName = zip.Replace("/", "\")
            Dim closing = Click("OK")
            form.Button2.PerformClick()
            Assert.Equal("Calibrate the touchscreen and power cycle the device.", closing())
            Dim shown = form.RichTextBox1.Text
            Assert.Contains("Old Firmware Version:3.0.4", shown)
            Assert.Contains("Finished Updating Display Code.", shown)
            Assert.Contains("Writing: 0x2100", shown)
            Assert.EndsWith("The MCU has successfully been updated." & vbLf, shown)
            Assert.Contains("file 1: 200 bytes", instrument.Lines())
            ' The package folder is saved with backslashes in firmware_files_location.txt, and the
            ' next open dialog starts there.
            Assert.Equal(package.Replace("/", "\"), File.ReadAllText(Path.Combine(folder, "firmware_files_location.txt")))

            ' With no name the dialog is cancelled, which leaves Button2 disabled.
            AnswerFile(form.OpenFileDialog2_Firmware)
            form.Button3.PerformClick()
            Assert.Equal(package.Replace("/", "\"), form.OpenFileDialog2_Firmware.InitialDirectory)
            Assert.False(form.Button2.Enabled)
            form.Close()
        End Using
    End Sub
End Class
