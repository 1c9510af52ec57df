' Stand-in for the road-marking measuring instrument, a device that can't be had here. It owns a
' pseudo-terminal, links its slave side at the path given on its command line (/dev/ttyUSB0, or a
' name such as COM3 in the program's working folder), answers the program's serial commands from
' its own state and prints a line for each command it handles. Settings saved with SPST are kept
' in instrument.settings in its working folder. Usage: mono Instrument.exe LINK [GARBLED], where
' GARBLED is the number of display-code frames the line garbles, which the instrument rejects.
Imports System.Globalization
Imports System.Runtime.InteropServices

Module Instrument
    <StructLayout(LayoutKind.Sequential)>
    Private Structure PollFd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure

    <DllImport("libc")> Private Function posix_openpt(flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function grantpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function unlockpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Function open(path As String, flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function tcgetattr(fd As Integer, attributes As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Function tcsetattr(fd As Integer, actions As Integer, attributes As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Sub cfmakeraw(attributes As Byte())
    End Sub
    <DllImport("libc")> Private Function symlink(target As String, path As String) As Integer
    End Function
    <DllImport("libc")> Private Function unlink(path As String) As Integer
    End Function
    <DllImport("libc")> Private Function poll(ByRef fds As PollFd, count As ULong, timeout As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function read(fd As Integer, buffer As Byte(), count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function write(fd As Integer, buffer As Byte(), count As IntPtr) As IntPtr
    End Function

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const POLLIN As Short = 1
    Private Const SettingsFile As String = "instrument.settings"
    Private Const Model As String = "Stripemaster 3 Qd Color"
    Private Const FirmwareVersion As String = "3.0.4"
    Private Const RecordHeaders As String = "Record #,Date-Time,Latitude,Longitude,Accuracy (m),Temp,RH,LOR,Lane #,LOR-Side,Assets,Stripe Width,Retro Reading,Retro Std. Deviation,Retro Pass or Fail,Retro Pass/Fail Limit Value,Qd Reading,Qd Std. Deviation,Qd Pass or Fail,Qd Pass/Fail Limit Value,CIE1931 x,CIE1931 y,Color Pass or Fail,Color Name,Std Comments,User Comment"
    ' The delays at which the detector's signal peaks.
    Private Const BestTxDelay As Integer = 500
    Private Const BestRxDelay As Integer = 490

    Private ReadOnly FactorySettings As New Dictionary(Of String, String) From {
        {"SERN", "100234"}, {"SMFD", "01-15-2024"}, {"SLSD", "06-01-2025"}, {"SCSN", "20417"},
        {"SCVL", "250"}, {"SCXL", "180"}, {"SCAN", "County Road Department"}, {"SLSN", "Service Desk"},
        {"SLSE", "support.example"}, {"MSTD", "480"}, {"MCER", "5"}, {"MQER", "5"}, {"MSRD", "470"}}
    Private ReadOnly NumberSettings As String() = {"SCVL", "SCXL", "MSTD", "MCER", "MQER", "MSRD"}
    Private settings As Dictionary(Of String, String)
    Private master As Integer
    Private ReadOnly pending As New Queue(Of Byte)
    Private ReadOnly random As New Random()
    Private firmwareMode As Boolean = False
    Private garbledFrames As Integer = 0

    Sub Main(args As String())
        master = posix_openpt(O_RDWR Or O_NOCTTY)
        grantpt(master)
        unlockpt(master)
        Dim slavePath = Marshal.PtrToStringAnsi(ptsname(master))
        ' Holding the slave side open keeps the pty usable while the program closes and reopens
        ' the port.
        Dim slave = open(slavePath, O_RDWR Or O_NOCTTY)
        Dim attributes(127) As Byte
        tcgetattr(slave, attributes)
        cfmakeraw(attributes)
        tcsetattr(slave, 0, attributes)
        If args.Length > 1 Then garbledFrames = CInt(args(1))
        unlink(args(0))
        symlink(slavePath, args(0))

        settings = New Dictionary(Of String, String)(FactorySettings)
        If IO.File.Exists(SettingsFile) Then
            For Each saved In IO.File.ReadAllLines(SettingsFile).Select(Function(l) l.Split("|"c))
                settings(saved(0)) = saved(1)
            Next
        End If
        Console.WriteLine("instrument on " & args(0) & " (" & slavePath & ")")

        Dim line As New Text.StringBuilder()
        Do
            Dim b = ReadByte(-1)
            If b = 13 Then
                If line.Length > 0 Then Handle(line.ToString())
                line.Clear()
            ElseIf b = AscW("D") AndAlso line.Length = 0 AndAlso firmwareMode Then
                ReceiveDisplayCode()
                firmwareMode = False
            ElseIf b <> 10 Then
                line.Append(ChrW(b))
            End If
        Loop
    End Sub

    Private Sub Handle(text As String)
        Dim parts = text.Split(","c)
        Dim command = parts(0)
        Dim value = String.Join(",", parts.Skip(1))
        Console.WriteLine("< " & text)
        If command.StartsWith("MSTD ") OrElse command.StartsWith("MSRD ") Then
            ' Written raw by Diagnostics' delay sweep: one line back.
            settings(command.Substring(0, 4)) = command.Substring(5)
            Reply(command & " OK")
        ElseIf command = "DFIR" Then
            Reply(Fire())
        ElseIf command = "SPST" Then
            IO.File.WriteAllLines(SettingsFile, settings.Select(Function(s) s.Key & "|" & s.Value))
            Reply("SPST OK")
        ElseIf command = "MODL" Then
            Reply("MODL " & Model, "OK")
        ElseIf command = "SFCR" Then
            Reply("SFCR " & FirmwareVersion, "OK")
        ElseIf command = "OFRS" Then
            Reply("OFRS " & RecordHeaders, "OK")
        ElseIf command = "FACT" Then
            settings = New Dictionary(Of String, String)(FactorySettings)
            Reply("FACT", "OK")
        ElseIf command = "FIRM" Then
            firmwareMode = True
            Reply("FIRM Ready For Display Code", "OK")
        ElseIf settings.ContainsKey(command) Then
            ' A number setting keeps its value when sent anything else.
            If value <> "" AndAlso value <> "?" AndAlso (IsNumeric(value) OrElse Not NumberSettings.Contains(command)) Then settings(command) = value
            Reply(command & " " & settings(command), "OK")
        Else
            Reply(command & " ?")
        End If
    End Sub

    ' One flash: calc value, TX_BKG, RX_BKG, TX_READ, RX_READ, VOLTS. The signal falls off away
    ' from the best delays while the noise stays, so the signal to noise peaks there.
    Private Function Fire() As String
        Dim tx = Val(settings("MSTD")) - BestTxDelay
        Dim rx = Val(settings("MSRD")) - BestRxDelay
        Dim signal = 1000 * Math.Exp(-(tx * tx + rx * rx) / 6.25)
        Dim txBackground = 20 + Noise()
        Dim rxBackground = 15 + Noise()
        Dim calc = signal + Noise()
        Dim fields = {calc, txBackground, rxBackground, 1800 + 5 * Noise(), rxBackground + calc, 12 + Noise() / 100}
        Return String.Join(",", fields.Select(Function(v) v.ToString("F3", CultureInfo.InvariantCulture)))
    End Function

    Private Function Noise() As Double
        Return Math.Sqrt(-2 * Math.Log(1 - random.NextDouble())) * Math.Cos(2 * Math.PI * random.NextDouble())
    End Function

    ' The display-code transfer that follows FIRM and a raw D: 133-byte frames, each file ended by
    ' 22, the transfer by 23, then the bytes 232 down to 225.
    Private Sub ReceiveDisplayCode()
        Console.WriteLine("< D")
        Send(102, 102)
        Dim b As Integer
        Do
            b = ReadByte(800)
            If b = -1 Then Send(102)
        Loop While b = -1
        Dim files = 0
        Dim received As New List(Of Byte)
        Dim expected = 1
        Dim lastGood = True
        Do Until b = 23
            If b = 1 Then
                Dim frame = ReadBytes(132)
                Dim data = frame.Skip(2).Take(128).ToArray()
                If garbledFrames > 0 Then
                    garbledFrames -= 1
                    lastGood = False
                    Send(21, 0)
                ElseIf frame(0) = (expected And 255) AndAlso frame(1) = 255 - frame(0) AndAlso frame(130) * 256 + frame(131) = Crc16(data) Then
                    received.AddRange(data)
                    expected += 1
                    lastGood = True
                    Send(6)
                Else
                    lastGood = False
                    Send(21, 0)
                End If
            ElseIf b = 22 Then
                If lastGood Then
                    ' The last block is padded with 255, which is not counted.
                    Dim size = received.Count
                    Do While size > 0 AndAlso received.Count - size < 128 AndAlso received(size - 1) = 255
                        size -= 1
                    Loop
                    Console.WriteLine("file " & files & ": " & size & " bytes")
                    files += 1
                    Send(6, 6)
                Else
                    Send(21, 0)
                End If
                received.Clear()
                expected = 1
                lastGood = True
            End If
            b = ReadByte(-1)
        Loop
        Console.WriteLine("display code received: " & files & " files")
        Do Until ReadByte(-1) = 225
        Loop
    End Sub

    Private Function Crc16(data As Byte()) As Integer
        Dim crc = 0
        For Each d In data
            crc = crc Xor (CInt(d) << 8)
            For bit = 1 To 8
                crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
            Next
        Next
        Return crc
    End Function

    Private Sub Reply(ParamArray lines As String())
        Dim bytes = Text.Encoding.ASCII.GetBytes(String.Concat(lines.Select(Function(l) l & vbCrLf)))
        write(master, bytes, New IntPtr(bytes.Length))
    End Sub

    Private Sub Send(ParamArray bytes As Byte())
        write(master, bytes, New IntPtr(bytes.Length))
    End Sub

    ' The next byte from the program, or -1 when none comes within the timeout (-1 waits).
    Private Function ReadByte(timeout As Integer) As Integer
        If pending.Count = 0 Then
            Dim fds As New PollFd With {.fd = master, .events = POLLIN}
            If poll(fds, 1, timeout) <= 0 Then Return -1
            Dim buffer(255) As Byte
            Dim count = read(master, buffer, New IntPtr(buffer.Length)).ToInt32()
            For i = 0 To count - 1
                pending.Enqueue(buffer(i))
            Next
            If pending.Count = 0 Then Return -1
        End If
        Return pending.Dequeue()
    End Function

    Private Function ReadBytes(count As Integer) As Byte()
        Return Enumerable.Range(0, count).Select(Function(i) CByte(ReadByte(-1))).ToArray()
    End Function
End Module
