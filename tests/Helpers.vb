' Test helpers: answering the modal boxes that a test goes through, a fresh program state, and the
' instrument stand-in (stubs/Instrument) run on a link.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Private ReadOnly timers As New List(Of Timer)

    ' A timer on the test's thread, which the modal loop keeps pumping, finds the box and acts on it.
    Public Function Answer(isBox As Func(Of Form, Boolean), act As Action(Of Form)) As Timer
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso isBox(f) Then
                        timer.Stop()
                        act(f)
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        timers.Add(timer)
        Return timer
    End Function

    ' Clicks the button of that text on the message box that opens next; the function returned
    ' stops waiting and gives the box's text, Nothing when none came.
    Public Function Click(buttonText As String) As Func(Of String)
        Dim text As String = Nothing
        Dim timer = Answer(Function(f) f.GetType().Name = "MessageBoxForm",
               Sub(f)
                   text = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = buttonText).PerformClick()
               End Sub)
        Return Function()
                   timer.Stop()
                   Return text
               End Function
    End Function

    ' Types the file name into the file dialog that opens next and confirms it; with no name it
    ' cancels the dialog.
    Public Sub AnswerFile(dialog As FileDialog, Optional fileName As String = Nothing)
        Dim field = Function(name As String) GetType(FileDialog).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)
        Answer(Function(f) f.GetType().Name = "DialogForm",
               Sub(f)
                   If fileName Is Nothing Then
                       CType(field("cancelButton"), Button).PerformClick()
                   Else
                       CType(field("fileNameComboBox"), ComboBox).Text = fileName
                       CType(field("openSaveButton"), Button).PerformClick()
                   End If
               End Sub)
    End Sub

    Public Sub Pump(Optional ms As Integer = 200)
        Dim until = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
    End Sub

    ' Stops the answers a failed test left waiting, closes the port and gives the program an empty
    ' data folder.
    Public Function FreshProgram() As String
        timers.ForEach(Sub(t) t.Stop())
        timers.Clear()
        If Module1._serialPort IsNot Nothing Then
            Module1.closeserialport()
            ' UpdateDisplay leaves the port's NewLine at CR.
            Module1._serialPort.NewLine = vbCrLf
        End If
        Module1.app_data_files_location = IO.Path.Combine(IO.Path.GetTempPath(), "sm-test-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Module1.app_data_files_location)
        Return Module1.app_data_files_location
    End Function

    Public Sub SavePort(port As String)
        IO.File.WriteAllText(IO.Path.Combine(Module1.app_data_files_location, "serial_port.txt"), port)
    End Sub
End Module

Public Class InstrumentStandIn
    Implements IDisposable
    Public Const Port As String = "/dev/ttyUSB0"
    Public ReadOnly Output As New List(Of String)
    Private ReadOnly process As Process

    Public Sub New(Optional link As String = Port, Optional folder As String = Nothing, Optional garbledFrames As Integer = 0)
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Instrument.exe")
        process = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & exe & """ " & link & " " & garbledFrames) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = If(folder, Module1.app_data_files_location)}}
        AddHandler process.OutputDataReceived, Sub(s, e)
                                                   If e.Data IsNot Nothing Then SyncLock Output : Output.Add(e.Data) : End SyncLock
                                               End Sub
        process.Start()
        process.BeginOutputReadLine()
        WaitFor("instrument on")
    End Sub

    Public Sub WaitFor(text As String)
        Dim until = Date.Now.AddSeconds(20)
        Do Until Lines().Any(Function(l) l.StartsWith(text)) OrElse Date.Now > until
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Function Lines() As String()
        SyncLock Output
            Return Output.ToArray()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        process.Kill()
        process.WaitForExit()
    End Sub
End Class
