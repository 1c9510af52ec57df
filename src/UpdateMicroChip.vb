Option Explicit On
Module UpdateMicroChip
    ''' <summary>
    ''' address is the full byte address including the extended part. data is hex text with two
    ''' characters per byte, and datLen counts bytes.
    ''' </summary>
    Structure HEXDATA 'structure used to define variables in the HEX file
        Dim address As Integer 'address in HEX File (integer value of 3byte hex address)
        Dim datLen As Short 'size of current list of data
        Dim data As String 'string of data
    End Structure
    ''' <summary>
    ''' This is passed by reference to PICBOOT.dll, so field order and types form the layout the DLL
    ''' reads.
    ''' </summary>
    Structure PIC
        Dim BootCmd As Byte
        Dim BootDatLen As Short
        Dim BootAddr As Integer
        Dim BytesPerBlock As Short
        Dim BytesPerAddr As Byte
        Dim MaxRetrys As Short
        Dim DeviceType As Short
    End Structure
    Structure PICBOOT
        Dim port_handle As Integer
        Dim bit_rate As Integer 'bit rate of PIC MCU Bootloader
        Dim comm_timeout As Integer 'timeout waiting for data from MCU
        Dim device_code As String 'PIC Device Code
        Dim device_code_alt As String
        Dim prog_mem_address_low As Integer  'lowest address of PIC CPU
        Dim prog_mem_address_high As Integer  'highest address of PIC CPU
        Dim device_write_block As Short 'minimum block size for writing to flash on MCU
        Dim device_read_block As Short 'minimum read size in bytes on MCU
        Dim device_erase_block As Short 'minimum erase size in bytes in MCU
        Dim device_bytes_per_address As Byte 'number of bytes per address
        Dim reset_vector_address As String 'reset vector data read from the MCU
        Dim user_reset_vector_address As Short 'address in memory according to PIC Datasheet of 1st instruction to be executed after reset, (end of bootloader), should be 0x100 or 256
        Dim user_reset_delay_address As Short 'delay in 100 us at address 0x102
    End Structure
    'constants
    Private Const BOOT_COMMAND_READ_VERSION As Byte = 0
    Private Const BOOT_COMMAND_READ_FLASH As Byte = 1
    Private Const BOOT_COMMAND_WRITE_FLASH As Byte = 2
    Private Const LOWER_WORD_MASK As Integer = 65535   '(0xffff)   'only use the lower 16bits in address
    Private Const FULL_ADDRESS_MASK As Integer = 33554431   '0x01ffffff
    Private Const UPPER_BYTE_MASK As Integer = 16711680  '0x00ff0000
    Private Const ROW_START_MASK As Integer = 16776704  '0x00ffff00
    ''' <summary>
    ''' This mask includes bit 24, so configuration addresses at 0x01F00000 give region 0x1F0
    ''' instead of falling into the program memory range.
    ''' </summary>
    Private Const UPPER_BYTE_MASK2 As Integer = 33488896  '0x01ff0000
    'link to PICBOOT.dll
    Public Declare Function SendPacket Lib "bin\PICBOOT.dll" Alias "SendPacket" (ByVal hComPort As Integer, ByRef PacketData As Byte, ByVal NumOfBytes As Short) As Short
    Public Declare Function GetPacket Lib "bin\PICBOOT.dll" Alias "GetPacket" (ByVal hComPort As Integer, ByVal PacketData As Byte, ByVal NumOfBytesLim As Short) As Short
    Public Declare Function OpenPIC Lib "bin\PICBOOT.dll" Alias "OpenPIC" (ByVal ComPort As String, ByVal BitRate As Integer, ByVal ReadTimeOut As Integer) As Integer
    Public Declare Function ClosePIC Lib "bin\PICBOOT.dll" Alias "ClosePIC" (ByVal hComPort As Integer) As Short
    Public Declare Function SendGetPacket Lib "bin\PICBOOT.dll" Alias "SendGetPacket" (ByVal hComPort As Integer, ByRef PacketData As Byte, ByVal NumOfBytes As Short, ByVal NumOfBytesLim As Short, ByVal NumOfRetrys As Short) As Short
    Public Declare Function ReadPIC Lib "bin\PICBOOT.dll" Alias "ReadPIC" (ByVal hComPort As Integer, ByRef LPpic As PIC, ByRef MemData As Byte) As Short
    Public Declare Function WritePIC Lib "bin\PICBOOT.dll" Alias "WritePIC" (ByVal hComPort As Integer, ByRef LPpic As PIC, ByRef MemData As Byte) As Short
    Public Declare Function VerifyPIC Lib "bin\PICBOOT.dll" Alias "VerifyPIC" (ByVal hComPort As Integer, ByVal LPpic As PIC, ByVal MemData As Byte) As Short
    Public Declare Function ErasePIC Lib "bin\PICBOOT.dll" Alias "ErasePIC" (ByVal hComPort As Integer, ByVal PICAddr As Integer, ByVal nBlock As Byte, ByVal nRetry As Byte) As Short
    Public Function GetPicBoot_PIC24EP256GU810() As PICBOOT
        Dim pic_boot As PICBOOT
        pic_boot.bit_rate = 115200
        pic_boot.comm_timeout = 3000
        pic_boot.device_code = "6182"
        pic_boot.device_code_alt = "6242"
        ' The program range is given in device addresses, two per 4-byte instruction; writing
        ' skips anything below the low address.
        pic_boot.prog_mem_address_low = &H2000
        pic_boot.prog_mem_address_high = &H2ABFF
        ' 512 bytes is 256 device addresses per write, and 4096 bytes is 2048 device addresses per
        ' erase.
        pic_boot.device_write_block = 512
        pic_boot.device_read_block = 4
        pic_boot.device_erase_block = 4096
        pic_boot.device_bytes_per_address = 2
        pic_boot.reset_vector_address = ""
        pic_boot.user_reset_vector_address = &H100
        pic_boot.user_reset_delay_address = &H102
        GetPicBoot_PIC24EP256GU810 = pic_boot
    End Function
    Public Function UpdateFirmware(ByVal com_port_name As String, ByVal file_directory As String, ByVal hex_filename As String) As Boolean
        'This function will update the firmware on the Microchip PIC24EP256GU810 LVLED MCU
        Dim pic_boot_s As PICBOOT
        Dim filename As String
        pic_boot_s = GetPicBoot_PIC24EP256GU810()
        filename = "progmem"
        ' The HEX file is converted before the port opens, so a bad file never reaches the
        ' controller.
        If ImportP24HEXFile(file_directory, hex_filename, filename, pic_boot_s) = False Then Return False
        Try
            Firmware_Update.ShowInfoLine("Opening " & com_port_name)
            pic_boot_s.port_handle = OpenPIC(com_port_name, pic_boot_s.bit_rate, pic_boot_s.comm_timeout)   'open com port
            ' OpenPIC returns a negative handle when the port cannot be opened.
            If pic_boot_s.port_handle < 0 Then
                MsgBox("Not Able To Open Com Port for PIC, handle = " & pic_boot_s.port_handle) : Return False
            End If
            Dim device_code As String = ReadDeviceID(pic_boot_s.port_handle)
            ' Either device code is accepted. A failed ID read returns "0", which matches neither
            ' code and stops the update here.
            If device_code <> pic_boot_s.device_code And device_code <> pic_boot_s.device_code_alt Then
                MsgBox("Unrecognized Device Code " & device_code) : ClosePIC(pic_boot_s.port_handle) : Return False
            End If
            Firmware_Update.ShowInfoLine("Beginning MCU Update")
            pic_boot_s.reset_vector_address = ReadDeviceResetVector(pic_boot_s.port_handle)
            Firmware_Update.ShowInfoLine("Reset Vector Address=" & pic_boot_s.reset_vector_address)
            Firmware_Update.ShowInfoLine("Bootloader Version=" & ReadVersion(pic_boot_s.port_handle))
            ' The whole program range is erased before any block is written, so a failure while
            ' writing leaves the rest of the range blank. Each failure closes the port it opened.
            If EraseRangeDevMem(pic_boot_s) = False Then ClosePIC(pic_boot_s.port_handle) : Return False
            If WriteRangeDevMem(pic_boot_s, file_directory, filename) = False Then ClosePIC(pic_boot_s.port_handle) : Return False
            Firmware_Update.ShowInfoLine("Resetting the CPU")
            If GotoRunMode(pic_boot_s) = False Then
                ClosePIC(pic_boot_s.port_handle)
                Return False
            End If
            Firmware_Update.ShowInfoLine("Closing " & com_port_name)
            If ClosePIC(pic_boot_s.port_handle) < 1 Then Firmware_Update.ShowInfoLine("Error closing " & com_port_name)
        Catch ex As Exception
            MsgBox(ex.Message)
            If pic_boot_s.port_handle > 0 Then ClosePIC(pic_boot_s.port_handle)
            Return False
        End Try
        Firmware_Update.ShowInfoLine("The MCU has successfully been updated.")
        Return True
    End Function
    Function GotoRunMode(ByVal pic_boot_s As PICBOOT) As Boolean
        'Resets the PIC by sending a reset command.  It is expected that the reset commmand will reset the OP immediately
        Dim packet(10) As Byte
        packet(0) = BOOT_COMMAND_READ_VERSION
        packet(1) = 0
        ' Only the send is checked. No reply is awaited because the controller is expected to
        ' reset at once.
        If SendPacket(pic_boot_s.port_handle, packet(0), 2) <> 2 Then
            Firmware_Update.ShowInfoLine("Error Resetting the CPU") : Return False
        End If
        Return True
    End Function
    Function WriteRangeDevMem(ByVal pic_boot_s As PICBOOT, ByVal file_directory As String, ByVal filename As String) As Boolean
        'This function reads a file with format line of ' 0xAAAAAA xx xx xx xx xx xx xx xx xx xx xx xx xx xx xx xx', 
        'where AAAAAA is the hex address in the PIC and xx is a byte value in hex and writes this data into the
        'flash memory of the PIC.
        'This function includes the ability to write data in a specified range of memory, including multiple lines of the progmem file
        'limitations:  address range in the file must be listed in numerical order in the progmem file
        '            : the progmem data in the file must be contiguous
        '(also a limitation of the bootloader)
        'Algorithm
        'Step 1 - Read the first line of data, input address and input data
        'Step 2 - Fill data into the write block for writing data to the flash memory
        'Step 3 - write data to MCU
        Dim outArray(512) As Byte
        Dim line1 As String 'input string
        Dim dataCnt As Short = 0 'count of data entries into data array   
        Dim n As Short
        Dim picV As PIC
        Dim marker As Short = pic_boot_s.device_write_block / 16 'number of 16 byte lines in each write block
        'loop to read input data file and put data into array
        'Open progmem file for reading
        Dim objStreamReader As System.IO.StreamReader 'declare object
        objStreamReader = My.Computer.FileSystem.OpenTextFileReader(file_directory & "\" & filename)
        While objStreamReader.EndOfStream = False 'Read through the file
            line1 = objStreamReader.ReadLine() 'Read line in from the file
            'Set PIC parameters for WritePIC Function
            picV.BootCmd = BOOT_COMMAND_WRITE_FLASH
            picV.BytesPerAddr = pic_boot_s.device_bytes_per_address
            picV.BytesPerBlock = pic_boot_s.device_write_block
            picV.MaxRetrys = 2
            picV.DeviceType = 0
            If dataCnt = 0 Then
                picV.BootDatLen = pic_boot_s.device_write_block
                ' The progmem file holds byte addresses, two per device address, so dividing by
                ' device_bytes_per_address gives the flash address. A first line starting 004000
                ' gives BootAddr 0x2000.
                picV.BootAddr = ((Val("&H" & Mid(line1, 1, 6) & "&") And FULL_ADDRESS_MASK)) / pic_boot_s.device_bytes_per_address
            End If
            For n = 0 To 15 'convert and fill 16 data values to send to PIC
                'Place data into Input Array
                outArray(dataCnt) = Val("&H" & Mid(line1, n * 3 + 8, 2))
                dataCnt = dataCnt + 1
            Next
            ' A block is sent once 512 bytes (32 lines) are gathered. A trailing partial block is
            ' never sent, so the progmem file must hold whole blocks, as ImportP24HEXFile writes
            ' them.
            If (dataCnt Mod picV.BootDatLen) = 0 Then
                ' Blocks below prog_mem_address_low are read but not written, and the counter is
                ' reset either way so the next block starts cleanly.
                If picV.BootAddr >= pic_boot_s.prog_mem_address_low Then
                    Firmware_Update.ShowInfoLine("Writing: 0x" & Hex(picV.BootAddr))
                    If WritePIC(pic_boot_s.port_handle, picV, outArray(0)) < 0 Then
                        Firmware_Update.ShowInfoLine("Write Error")
                        objStreamReader.Close()
                        Return False
                    End If
                    ' Each block is verified straight after it is written, so a mismatch stops the
                    ' update before the next block.
                    If VerifyWrite(pic_boot_s, picV, outArray) = False Then
                        Firmware_Update.ShowInfoLine("Verify Error")
                        objStreamReader.Close()
                        Return False
                    End If
                End If
                dataCnt = 0
            End If
        End While
        'Close the progmem file
        objStreamReader.Close()
        Return True
    End Function
    Function VerifyWrite(ByVal pic_boot_s As PICBOOT, ByVal picV As PIC, ByVal outArray() As Byte) As Boolean
        '--------- Verify the programming by reading the data from the PIC and comparing the data to the outarray data. -----
        Dim inArray(512) As Byte
        Dim num As Short
        Dim index As Integer
        Dim j As Integer
        ' picV is a Structure passed ByVal, so changing the command and block size here does not
        ' affect the caller. BootAddr and BootDatLen still describe the block just written.
        picV.BootCmd = BOOT_COMMAND_READ_FLASH
        picV.BytesPerBlock = pic_boot_s.device_read_block  'bytesPerBlock
        num = ReadPIC(pic_boot_s.port_handle, picV, inArray(0))   'PIC Address is in picV.BootAddr
        index = picV.BootAddr
        If num < 0 Then
            Firmware_Update.ShowInfoLine("Read Failure at address 0x" & Hex(index)) : Return False
        End If
        ' Each step compares one 4-byte instruction and advances index by 2 device addresses, so
        ' the second instruction of a block at 0x2000 is reported as 0x2002.
        For j = 0 To num - 1 Step picV.BytesPerBlock
            If inArray(j) <> outArray(j) Or inArray(j + 1) <> outArray(j + 1) Or inArray(j + 2) <> outArray(j + 2) Or inArray(j + 3) <> outArray(j + 3) Then
                Select Case index
                    Case 0   'address of stack base, ignore errors
                    Case 2  'address of unimplemented trap vector, ignore errors
                    Case pic_boot_s.user_reset_vector_address   'address of user reset vector, ignore errors
                    Case pic_boot_s.user_reset_delay_address   'address of user reset delay (time used to delay 1st instruction after program update)
                    Case Else
                        Firmware_Update.ShowInfoLine("Verify Error at 0x" & Hex(index) & " should be: 0x" & Hex(CLng(outArray(j + 3)) * (Hex(&H1000000)) + CLng(CLng(outArray(j + 2)) * &H10000) + CLng(CLng(outArray(j + 1)) * &H100) + CLng(outArray(j))) _
                            & " but read: 0x" & Hex(CLng(inArray(j + 3)) * (Hex(&H1000000)) + CLng(CLng(inArray(j + 2)) * &H10000) + CLng(CLng(inArray(j + 1)) * &H100) + CLng(inArray(j))))
                        Return False
                End Select
            End If
            index = index + picV.BytesPerAddr
        Next
        Return True
    End Function
    Function EraseRangeDevMem(ByVal pic_boot_s As PICBOOT) As Boolean
        'This function erases the flash memory of the PIC in a specified range of memory.
        Dim nblock As Byte 'number of blocks of memory to erase in block
        'the bootloader limits the number of erases of blocks (nblocks) to 255 blocks. So we must erase the flash in larger blocks for larger file sizes
        Dim addr As Integer = pic_boot_s.prog_mem_address_low   'address from which to start erase of flash memory
        Dim addEnd As Integer = pic_boot_s.prog_mem_address_low    'end address of block to erase
        Dim addMax As Integer = pic_boot_s.prog_mem_address_high           'highest address of block to erase
        Dim bytesPerAddr2 As Byte = pic_boot_s.device_bytes_per_address    'word by address = 2
        Dim bytesPerBlock2 As Short = pic_boot_s.device_erase_block      'bytes in a block
        Firmware_Update.ShowInfoLine("Begin Erasing Microcontroller Memory from 0x" & Hex(addEnd) & " to 0x" & Hex(addMax))
        While addr < addMax + 1
            ' addEnd stays at prog_mem_address_low, so every pass computes the same count. With
            ' the PIC24EP256GU810 values, (0x2ABFF - 0x2000 + 1) * 2 / 4096 = 81.5, which is
            ' rounded to 82 when stored in the Byte.
            nblock = ((addMax - addEnd + 1) * bytesPerAddr2) / bytesPerBlock2  'number of blocks to erase in sector = number of bytes in sector / number of bytes in a block
            If nblock > 255 Then nblock = 255 'limit the number of blocks to one byte (255)
            Firmware_Update.ShowInfoLine("Erasing " & nblock & " blocks of " & bytesPerBlock2 & " bytes each, starting at address 0x" & Hex(addr))
            If ErasePIC(pic_boot_s.port_handle, addr, nblock, 5) < 0 Then
                Firmware_Update.ShowInfoLine("Erase Failure")
                Return False
            End If
            ' Each erase block covers 4096 / 2 = 2048 device addresses. 82 blocks move addr from
            ' 0x2000 to 0x2B000, which is past addMax, so the loop ends after one pass.
            addr = addr + ((bytesPerBlock2 / bytesPerAddr2) * nblock) 'next block to erase is offset by the block size in words
        End While
        Firmware_Update.ShowInfoLine("Finished Erasing Old Firmware")
        Return True
    End Function
    Function ReadDeviceResetVector(ByVal port_handle As Integer) As String
        Dim j As Integer
        Dim outString As String
        'read user reset vector address----------------------------------------
        Dim out_array(20) As Byte
        out_array(0) = BOOT_COMMAND_READ_FLASH
        out_array(1) = 2                    '# of 2 byte addresses to read
        out_array(2) = 0                    ' address lower byte
        out_array(3) = 0                    'low byte of address
        out_array(4) = 0                   'high byte of address (only 3 bytes of hex address
        '(only lower 3 of 4 bytes are valid)
        If SendGetPacket(port_handle, out_array(0), 5, 255, 5) < 0 Then
            Firmware_Update.ShowInfoLine("Reset Vector not read")
            Return "0"
        End If
        outString = ""
        For j = 0 To (2 * 4 - 1)
            ' The reply is read back from out_array, and data begins after the 5 header bytes. Two
            ' addresses of 4 bytes each give 8 values.
            outString = outString + Dec2Hex(out_array(j + 5), 2) + " "
        Next
        Return outString
    End Function
    Function ReadDeviceID(ByVal port_handle As Integer) As String
        'read the ID code from the 2 bytes starting at address &HFF0000 of the PIC
        Dim nElements As Short = 4 '2 16 bit words
        Dim num As Short
        Dim pic As PIC
        Dim inArray(20) As Byte   '(needs to hold 16 words of data = 4*8-bytes)
        inArray(0) = 0
        inArray(1) = 0
        pic.BootAddr = UPPER_BYTE_MASK  '0x0FF0000 = location of ID bytes
        pic.BootCmd = BOOT_COMMAND_READ_FLASH
        pic.BytesPerBlock = 4 'bytes per block
        pic.BytesPerAddr = 2 'bytes per word
        pic.BootDatLen = nElements  'number of bytes to fetch
        pic.MaxRetrys = 2
        num = ReadPIC(port_handle, pic, inArray(0))
        If num > 0 Then
            ' The ID is assembled low byte first and returned in decimal, so device_code must be
            ' given in decimal form. Bytes 0x26 and 0x18 give 0x1826 = 6182.
            Return CStr(CInt(inArray(1)) * &H100 + CInt(inArray(0)))
        Else
            Return "0"
        End If
    End Function
    Function ReadVersion(ByVal port_handle As Integer) As String
        'read the bootloader version from the PIC MCU by sending the command BOOT_COMMAND_READ_VERSION
        Dim out_array(10) As Byte
        out_array(0) = BOOT_COMMAND_READ_VERSION
        out_array(1) = 2 '# of bytes to read = 2
        ' Returning 0 from a String function yields "0". Byte 3 is shown before byte 2, so values
        ' 1 and 4 read as "v1.4".
        If SendGetPacket(port_handle, out_array(0), 2, 10, 1) <= 0 Then Return 0 'Timeout  max 1 retries
        Return ("v" & CStr(out_array(3)) & "." & CStr(out_array(2)))  'swap bytes 2 & 3
    End Function
    Function Dec2Hex(ByVal MyInteger, ByVal MyWidth) As String
        'This function converts a decimal number (MyInteger) into a hexadecimal number and pads it with zeros so
        'that it will be MyWidth in length.
        'MyWidth needs to be 2 or larger
        Const MyZero As String = "0"
        Dim MyHex As String
        Dim NumZeros As Integer
        NumZeros = CInt(MyWidth)
        MyHex = Hex(CInt(MyInteger)) 'convert decimal to hex
        If Len(MyHex) > NumZeros Then 'if MyInteger is too large to be represented as a hex number, take just the
            Dec2Hex = Mid(MyHex, Len(MyHex) - NumZeros, NumZeros) 'lowest 3 bytes
        Else 'otherwise, pad with zeros
            ' A hex string shorter than MyWidth is left-padded, so 0x2000 at width 6 becomes
            ' 002000.
            While Len(MyHex) <> NumZeros
                MyHex = MyZero & MyHex
            End While
            Dec2Hex = MyHex
        End If
    End Function
    Function ImportP24HEXFile(ByVal FileDirectory As String, ByVal InHEXFile As String, ByVal OutProgFile As String, pic_boot_s As PICBOOT) As Boolean
        'This function seperates the input hex file into a file called "progmem" and "config" and "eedata"
        'The file progmem contains all of the address and data that is addressable as flash.
        'The file eedata contains all of the address and data that is used as eeprom data contained in the ihex file
        'The file config contains the address and data that is used to configure the PIC
        'This function handles:
        'creating the progmem file with only progmem data
        'creating the eedata file with only eedata
        'creating the config file with only config data
        'Assumptions:
        '1. Assume that the progmem data is separated from the eedata data and config data in the ihex file.
        '2. Assume that the configuration data will only be used to re-write the data to the configuration memory locations
        Dim inString As String
        Dim hexData() As String 'array of data from hex file, strings
        Dim hData() As HEXDATA 'structure to maintain hex record address, size and data, records in a HEX file
        Dim i, j As Short
        Dim packDataArray(511) As Byte 'data array to pack into the chunks of data to send to the PIC
        Dim outDataBuf As String 'output buffer for converting data to output file
        Dim endPACK As Boolean 'flag to end the writing of the data packages (end of blocks on 16 byte boundaries)
        Dim extAddress24 As Integer 'upper 8 bits of extended address in 24 bit word
        Dim bytecnt As Byte 'number of data bytes to read (count)
        Dim startAddress As Integer 'start address of hex record
        Dim nRowCount As Short 'count bytes to fill 512 byte buffer
        Dim addOffsetOld As Integer 'old page offset ( lowest 16 bit of extended address)
        Dim nPAGE As Byte 'number of bytes to start writing into next page
        Dim temp_dataArray(16) As Byte
        Dim present_offset As Integer 'address offset input from the present line of the hex file
        'first verify that you can open the hex file and check that it has the correct format
        If ValidateHEXFile(FileDirectory & "\" & InHEXFile) = False Then
            MsgBox("Invalid HEX File = " & InHEXFile) : Return False
        End If
        '--------------- Read the input hex file into a string array to break it into records ------------------------------
        Try 'write output files
            'Open the progmem ouput file for writing
            Dim progmemWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileDirectory & "\" & OutProgFile, False, System.Text.Encoding.ASCII)
            'Open the eedata file after deleting the current file
            Dim eedataWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileDirectory & "\" & "eedata", False, System.Text.Encoding.ASCII)
            'Open the config file after deleting the current file
            Dim configWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileDirectory & "\" & "config", False, System.Text.Encoding.ASCII)
            inString = My.Computer.FileSystem.ReadAllText(FileDirectory & "\" & InHEXFile)
            'use that data to make the array (remove the last line break of the string)
            hexData = Split(Left$(inString, Len(inString) - 2), vbCrLf) 'array for data in the hex file
            'define hData structure for size of hexdata array
            ReDim hData(UBound(hexData)) 'size to the size of the HEX file data, number of read data items in ihex file
            j = 0 'count for hdata structure
            For i = 0 To UBound(hexData) 'for each line in the input HEX file (usage can be seen from the PIC24 Datasheet section 3.1)
                bytecnt = Val("&H" & Mid(hexData(i), 2, 2))  'get byte count from line in hex file, 2 characters at position 2 on string
                startAddress = Val("&H" & Mid(hexData(i), 4, 4) & "&") And LOWER_WORD_MASK 'We are only using the lower 16 bits with a mask
                ' Only record types 0, 1 and 4 are used; all other types are skipped.
                Select Case CByte(Val("&H" & Mid(hexData(i), 8, 2)))  'get record type from line in the hex file
                    Case 1  'end of file, exits the loop
                        Exit For
                    Case 0  'add record number with data
                        ' Data records carry only the low 16 address bits and the upper 16 come
                        ' from the last type 4 record. For example, ext 0x0001 with offset 0x2000
                        ' gives byte address 0x12000.
                        hData(j).address = (extAddress24 * &H10000) + (startAddress And LOWER_WORD_MASK)
                        hData(j).data = Mid(hexData(i), 10, bytecnt * 2)
                        hData(j).datLen = bytecnt
                        j = j + 1 'incremented each data entry
                    Case 4 'Extended Linear address record
                        ' This value applies to every following data record until the next type 4
                        ' record; before the first one it is 0.
                        extAddress24 = Val("&H" & Mid(hexData(i), 10, 4) & "&") And LOWER_WORD_MASK
                End Select
            Next  'end of search for beginning of each hex record
            'Set the size of the array 'leave only the good data
            ReDim Preserve hData(j - 1)  'leave only those data records that have address and data
            'sort the data by address, so that any page with multiple records will be together
            'you must be reading in and processing the data by page, from the lowest address to the highest address
            QuickSortHex(hData, LBound(hData), UBound(hData))
            'initialize the array to 0xFF
            For j = 0 To pic_boot_s.device_write_block - 1
                ' Each instruction takes 4 bytes with a zero high byte, so a blank block is FF FF
                ' FF 00 repeated.
                If ((j + 1) Mod 4) = 0 Then
                    packDataArray(j) = 0 'fill with 0 every 4th byte (hi order byte of word)
                Else
                    packDataArray(j) = &HFF
                End If
            Next
            i = 0 'count of hexData
            addOffsetOld = hData(0).address And ROW_START_MASK  'old page offset ( lowest 16 bit of extended address)
            ' When endPACK is True the block buffer holds nothing to write. It turns False only
            ' when a byte other than 0xFF lands outside the every-4th position, so blank blocks
            ' never reach the progmem file.
            endPACK = True 'Flag that marks the end of the pack
            While i < (UBound(hData) + 1) 'Process the hex file for the current hex record
                ' Masking with 0x01FF0000 and dividing by 0x10000 picks the record's region: 0x00
                ' to 0xFD is program memory, 0xFE and 0xFF are EEPROM data, 0x1F0 is
                ' configuration, and any other value is dropped. The masked value is a multiple of
                ' 0x10000, so the division is exact.
                extAddress24 = (hData(i).address And UPPER_BYTE_MASK2) / &H10000  'output upper 8 bits of extended address in 24 bit word
                Select Case extAddress24
                    Case 0 To &HFD 'write out the progmem data in the next section
                        'put data into the data buffer to send to the PIC
                        'if the data is not on the same page or out of room in the buffer, then
                        If (hData(i).address - addOffsetOld) > (pic_boot_s.device_write_block - 1) Then
                            '           pack the packDataArray with the blank data up to the end of the block  (PACK # 1)
                            'reset page offset to the current address
                            'reset the contents of the packDataArray to 0xFF values
                            'transfer the temp_dataArray data to the fill data in the block of the packDataArray
                            present_offset = addOffsetOld
                            j = 0
                            outDataBuf = " "
                            If endPACK = False Then
                                '           pack the packDataArray with the blank data up to the end of the block  (PACK # 1)
                                While j < pic_boot_s.device_write_block
                                    If ((j Mod 16) = 0) Then
                                        ' Each progmem line is a 6-digit hex byte address followed
                                        ' by 16 bytes written as "xx ". This is the layout
                                        ' WriteRangeDevMem parses: the address at character 1 and
                                        ' data from character 8, every 3 characters. One block
                                        ' yields 32 lines.
                                        outDataBuf = Dec2Hex(present_offset, 6) & " "
                                    End If
                                    outDataBuf = outDataBuf & Dec2Hex(packDataArray(j), 2) & " "
                                    present_offset = present_offset + 1
                                    j = j + 1
                                    If (((j Mod 16) = 0) And (j <> 0)) Then  'new line
                                        progmemWriter.WriteLine(outDataBuf) 'write to progmem file
                                    End If
                                End While
                                endPACK = True
                            End If
                            addOffsetOld = hData(i).address And ROW_START_MASK 'page offset ( lowest 16 bit of extended address)
                            'reset the contents of the packDataArray to 0xFF values
                            For j = 0 To pic_boot_s.device_write_block - 1
                                If ((j + 1) Mod 4) = 0 Then
                                    packDataArray(j) = 0 'fill with 0 every 4th byte (hi order byte of word)
                                Else
                                    packDataArray(j) = &HFF
                                End If
                            Next
                            ' Bytes carried over from a record that crossed the previous block end
                            ' go to the start of the new block and count as content like any other
                            ' byte.
                            For j = 0 To nPAGE - 1
                                packDataArray(j) = temp_dataArray(j)
                                If ((j + 1) Mod 4) <> 0 Then
                                    If temp_dataArray(j) <> &HFF Then
                                        endPACK = False
                                    End If
                                End If
                            Next
                            nPAGE = 0
                        End If
                        If (hData(i).address + hData(i).datLen - addOffsetOld) > (pic_boot_s.device_write_block - 1) Then
                            ' nPAGE is the number of bytes that spill past the end of the current
                            ' 512-byte block. A record at block offset 0x1F8 with 16 bytes gives
                            ' 504 + 16 - 512 = 8, so 8 bytes are carried over and datLen drops to
                            ' 8.
                            nPAGE = (((pic_boot_s.device_write_block - 1) And hData(i).address) + hData(i).datLen) - pic_boot_s.device_write_block
                            'decrement the count of data items.
                            hData(i).datLen = hData(i).datLen - nPAGE
                            'record the number of remaining data items that need to be inserted into the next packDataArray block
                            For j = 0 To nPAGE - 1 'retrieve the remaining data.
                                ' The carried bytes start after the first datLen bytes, and datLen
                                ' has already been reduced. temp_dataArray holds 17 bytes, so a
                                ' longer tail throws and the Catch reports it as a read error.
                                temp_dataArray(j) = Val("&H" & Mid(hData(i).data, (j * 2) + 1 + (hData(i).datLen * 2), 2))  'get the data items left over
                            Next
                        End If
                        ' This is the record's position inside its 512-byte block; address 0x4210
                        ' gives offset 0x010.
                        nRowCount = hData(i).address And (pic_boot_s.device_write_block - 1)
                        'transfer the present data contents into the packDataArray
                        For j = 0 To hData(i).datLen - 1
                            packDataArray(nRowCount) = Val("&H" & Mid(hData(i).data, (j * 2) + 1, 2))  'write data byte to packDataArray
                            nRowCount = nRowCount + 1 'point to next memory location
                            ' Bytes in the every-4th position and 0xFF bytes do not count as
                            ' content when deciding whether the block must be written.
                            If ((((j + 1) Mod 4) <> 0) AndAlso (Val("&H" & Mid(hData(i).data, (j * 2) + 1, 2)) <> &HFF)) Then
                                endPACK = False
                            End If
                        Next
                    Case &HFE To &HFF '01 ff 07 82 - write out the eeData, if present
                        'build the eeData array to write to the eeData file
                        outDataBuf = Dec2Hex(hData(i).address, 6) & " " 'include 0 padding for large numbers, or lower order if a large number is converted from hex to decimal
                        j = 1
                        inString = Mid(hData(i).data, j, 2)
                        ' Mid returns an empty string past the end of the data, which ends the
                        ' loop after the last byte.
                        While inString <> ""  'check for end of datbuf array
                            outDataBuf = outDataBuf & inString & " " 'convert the  current data record to string to write out to the ascii file
                            inString = Mid(hData(i).data, (j * 2) + 1, 2)
                            j = j + 1
                        End While
                        eedataWriter.WriteLine(outDataBuf) 'write to eedata file
                    '01 f0 xx xx - write out the configuration data
                    Case &H1F0
                        'build the Configuration data array to write to the configuration data file
                        outDataBuf = Dec2Hex(hData(i).address, 7) & " " 'include 0 padding for large numbers, or lower order if a large number is converted from hex to decimal
                        j = 1
                        inString = Mid(hData(i).data, j, 2)
                        While inString <> ""  'check for end of datbuf array
                            outDataBuf = outDataBuf & inString & " " 'convert the  current data record to string to write out to the ascii file
                            inString = Mid(hData(i).data, (j * 2) + 1, 2)
                            j = j + 1
                        End While
                        configWriter.WriteLine(outDataBuf) 'write to config file
                End Select
                'next end of loop
                i = i + 1
            End While  'go to next record and look at the address_  next data record
            'write out the remaining part of the 0x200 array if not filled at the end of file, with blank data
            j = 0
            present_offset = addOffsetOld
            outDataBuf = " "
            ' The last block is still in the buffer when the records run out, so it is flushed
            ' here under the same content rule.
            If endPACK = False Then
                '           pack the packDataArray with the blank data up to the end of the block  (PACK # 1)
                While j < pic_boot_s.device_write_block
                    If ((j Mod 16) = 0) Then
                        outDataBuf = Dec2Hex(present_offset, 6) & " "
                    End If
                    outDataBuf = outDataBuf & Dec2Hex(packDataArray(j), 2) & " "
                    present_offset = present_offset + 1
                    j = j + 1
                    If (((j Mod 16) = 0) And (j <> 0)) Then  'new line
                        progmemWriter.WriteLine(outDataBuf) 'write to progmem file
                    End If
                End While
            End If
            'Close the files
            progmemWriter.Close()
            eedataWriter.Close()
            configWriter.Close()
        Catch ex As Exception
            MsgBox("Error Reading Hex File") : Return False
        End Try
        Return True 'Successful conversion
    End Function
    Function ValidateHEXFile(ByVal InHEXFile As String) As Boolean
        'This function checks the file to see if it is a valid hex file
        'opens the file 
        'reads the file up to an end of file marker
        'Validates the check sum on each record
        Try
            Dim hex_line As String
            Dim ascii_character As Short
            Dim record_type As Short
            Dim record_cksum_data As Short
            Dim cksum_data As Short
            Dim objStreamReader As System.IO.StreamReader
            Dim i As Integer
            objStreamReader = My.Computer.FileSystem.OpenTextFileReader(InHEXFile)
            If objStreamReader.EndOfStream Then
                objStreamReader.Close()
                MsgBox("Empty HEX File") : Return False
            End If
            While objStreamReader.EndOfStream = False
                hex_line = objStreamReader.ReadLine()
                record_type = 0  'set to clear the field
                ' An empty line is treated as a space, so blank lines pass.
                If Mid(hex_line, 1, 1) = "" Then ascii_character = 32 Else ascii_character = Asc(Mid(hex_line, 1, 1))  'Convert character to ASCII version 32 is ' '
                'a record starts with ':', only ASCII 0x09, 0x0A, 0x0D and 0x20 are allowed otherwise
                Select Case ascii_character
                    Case 58 ':' 'check for end of record
                        record_type = (Val("&H" & Mid(hex_line, 8, 2)))
                        cksum_data = (Val("&H" & Mid(hex_line, 2, 2)))
                        Dim strtAddress As Integer = Val("&H" & Mid(hex_line, 4, 4)) And LOWER_WORD_MASK 'We are only using the lower 16 bits with a mask
                        record_cksum_data = 0
                        ' A record covers count + 5 bytes: the count, two address bytes, the type,
                        ' the data and the checksum. They are read two characters at a time from
                        ' character 2. A valid record sums to 0 modulo 256, as in
                        ' 02+00+00+04+00+00+FA = 0x100.
                        For i = 0 To cksum_data + 4
                            'line:=:02 0000 04 0000:FA (checksum is FA
                            record_cksum_data = record_cksum_data + (Val("&H" & Mid(hex_line, (2 * i) + 2, 2))) 'sum of all numbers (lower 4 bytes of sum)
                        Next
                        If (record_cksum_data And &HFF) <> 0 Then
                            'CheckSum Error
                            objStreamReader.Close()
                            MsgBox("Invalid Checksum in HEX fILE") : Return False
                        End If
                    Case 9, 10, 13, 32 'ASCII 0x09, 0x0A, 0x0D, ' '
                    Case Else
                        objStreamReader.Close()
                        MsgBox("Invalid Character in HEX fILE") : Return False
                End Select
                ' Validation stops at the end-of-file record, so anything after it is not checked.
                If record_type = 1 Then Exit While 'end of record marker found
                ' Reaching the end of the stream without a type 1 record rejects the file.
                If objStreamReader.EndOfStream Then
                    'reached the end of the file without seeing an end of record marker
                    objStreamReader.Close()
                    MsgBox("Invalid Ending of HEX fILE") : Return False
                End If
            End While
            objStreamReader.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return False
    End Function
    Sub QuickSortHex(ByVal hexArray() As HEXDATA, ByVal inLow As Long, ByVal inHi As Long)
        Dim pivot As Integer
        Dim tmpSwap As HEXDATA
        Dim tmpLow As Integer
        Dim tmpHi As Integer
        tmpLow = inLow
        tmpHi = inHi
        pivot = hexArray((inLow + inHi) \ 2).address ' Get the pivot element from the middle of the list
        ' Divide into two lists
        While tmpLow <= tmpHi
            ' Look for the element at the low position that is > the pivot and move tmpLow to it
            ' Taking into consideration scenarios where the Low passed in could be the highest value in the array
            While hexArray(tmpLow).address < pivot And tmpLow < inHi
                tmpLow += 1
            End While
            ' Look for the element at the high position that is < the pivot and move tmpHi to it
            ' Taking into consideration scenarios where the Hi passed in could be the lowest value in the array
            While pivot < hexArray(tmpHi).address And tmpHi > inLow
                tmpHi -= 1
            End While
            ' If the tmpLow <= tmpHi then swap the values at those positions
            ' Ensure tmpLow and tmpHi are updated to not get caught in a loop
            If tmpLow <= tmpHi Then
                tmpSwap = hexArray(tmpLow)
                hexArray(tmpLow) = hexArray(tmpHi)
                hexArray(tmpHi) = tmpSwap
                tmpLow += 1 ' Set tmpLow to one position higher 
                tmpHi -= 1 ' Set tmpHi to one position lower
            End If
        End While
        ' Recursivly sort the two newly divided lists
        If inLow < tmpHi Then QuickSortHex(hexArray, inLow, tmpHi)
        If tmpLow < inHi Then QuickSortHex(hexArray, tmpLow, inHi)
    End Sub
End Module
