<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Dialogs
    ''' <summary>
    ''' Runs a call while a timer answers each dialog it shows (InputBox, MsgBox) as a user would:
    ''' types the answer into its text box and presses its default button. Returns the texts that
    ''' each dialog showed.
    ''' </summary>
    Public Function Answering(answer As String, run As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dialog In Application.OpenForms.Cast(Of Form)().ToList()
                    For Each box In dialog.Controls.OfType(Of TextBox)()
                        box.Text = answer
                    Next
                    shown.Add(String.Join(" ", dialog.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(dialog))))
                    dialog.AcceptButton.PerformClick()
                Next
            End Sub
        timer.Start()
        Try
            run()
        Finally
            timer.Stop()
        End Try
        Return shown
    End Function
End Module
