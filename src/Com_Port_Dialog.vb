' Lets the user tick one serial port, and saves that port's name to serial_port.txt under
' app_data_files_location. On load it calls Read_Last_Serial_Port. The scan button closes any open
' port, tries each system port with openserialport, and ticks the first one that opens. Only one
' item stays ticked, so OK writes the user's actual choice.
Imports System.Runtime.InteropServices
Imports System.IO.Ports

Public Class Com_Port_Dialog
    Private Shared _serialPort As SerialPort

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK


        ' The folder must exist before StreamWriter creates the file inside it.
        If (My.Computer.FileSystem.DirectoryExists(app_data_files_location) = False) Then
            Call My.Computer.FileSystem.CreateDirectory(app_data_files_location)
        End If

        ' The file is overwritten only when a port is ticked; with nothing ticked the saved port
        ' stays.
        If Com_Port_List.CheckedItems.Count > 0 Then
            Dim s As New IO.StreamWriter(app_data_files_location & "\serial_port.txt")
            ' Only the first checked item is written, which is the single tick left by
            ' SelectedIndexChanged.
            s.WriteLine(Com_Port_List.CheckedItems.Item(0))
            s.Close()
        Else
            MsgBox("Invalid Com Port Selection")
        End If

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Com_Port_Dialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call Read_Last_Serial_Port()
    End Sub

    Private Sub Com_Port_List_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Com_Port_List.SelectedIndexChanged
        ' Ticking a second box unticks every item except the one at SelectedIndex; for example,
        ' ticking COM4 while COM3 is ticked leaves only COM4.
        If (Com_Port_List.CheckedItems.Count > 1) Then
            For i = 0 To Com_Port_List.Items.Count - 1
                If i <> Com_Port_List.SelectedIndex Then
                    Com_Port_List.SetItemChecked(i, False)
                End If
            Next
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ports() As String = SerialPort.GetPortNames()
        Dim port As String

        Dim success As Boolean = False

        ' All ticks are cleared first, so a scan that finds nothing leaves no port ticked.
        If (Com_Port_List.Items.Count > 0) Then
            For i = 0 To Com_Port_List.Items.Count - 1
                Com_Port_List.SetItemChecked(i, False)
            Next
        End If
        Com_Port_List.Update()

        closeserialport()
        ' Ports are tried in GetPortNames order, and the loop stops at the first one that opens,
        ' so later ports are never probed.
        For Each port In ports
            If (openserialport(port) = True) Then
                Label2.Text = GetModelType() & "Found On " & port

                If (Com_Port_List.Items.Count > 0) Then
                    For i = 0 To Com_Port_List.Items.Count - 1

                        ' The match is by text, so a port missing from the list is reported in
                        ' Label2 but gets no tick.
                        If Com_Port_List.Items.Item(i).ToString = port Then
                            Com_Port_List.SetItemChecked(i, True)
                            Exit For
                        End If
                    Next
                End If

                success = True
                Exit For
            End If
        Next

        ' success stays False when no port opens, including when GetPortNames returns no ports.
        If success = False Then
            Label2.Text = "Instrument Not Found"
        End If
    End Sub
End Class
