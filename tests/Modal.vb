' Answers the modal boxes (MsgBox, MessageBox, dialogs) that a test goes through: a timer on the
' test's thread, which the modal loop keeps pumping, finds the box and acts on it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Modal
    Public Sub Answer(isBox As Func(Of Form, Boolean), act As Action(Of Form))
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
    End Sub

    ' Clicks the button of that text on the message box that opens next, and gives its text.
    Public Function Click(buttonText As String) As Func(Of String)
        Dim text As String = Nothing
        Answer(Function(f) f.GetType().Name = "MessageBoxForm",
               Sub(f)
                   text = f.Controls.OfType(Of Label)().Select(Function(l) l.Text).FirstOrDefault()
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = buttonText).PerformClick()
               End Sub)
        Return Function() text
    End Function

    Public Sub Pump(Optional ms As Integer = 200)
        Dim until = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
    End Sub
End Module
