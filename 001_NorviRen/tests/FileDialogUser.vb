''' <summary>
''' Plays the user in the next file dialog that opens: types the file's name and presses the
''' dialog's Open or Save button. Saving over a file, it then answers OK to each message that
''' shows, the question whether to overwrite the file first, until none is left.
''' </summary>
Public Module FileDialogUser

    ' The messages answered after the last choice, the overwrite question among them
    Public Answered As Integer

    Public Sub Choose(ByVal file As String)
        Dim answering As Boolean = False
        Answered = 0
        Dim user As New Timer With {.Interval = 300}
        AddHandler user.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    Dim controls As List(Of Control) = AllControls(dialog)
                    Dim button As Button = controls.OfType(Of Button).FirstOrDefault(Function(b) If(answering, b.Text = "OK", {"Open", "Save"}.Contains(b.Text.Replace("&", ""))))
                    If button Is Nothing Then Continue For
                    If Not answering Then
                        controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                        answering = button.Text.Replace("&", "") = "Save" AndAlso IO.File.Exists(file)
                        If Not answering Then user.Stop()
                    Else
                        Answered += 1
                    End If
                    ' Pressed after this tick, so that the next tick can answer a message
                    dialog.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                    Return
                Next
                If answering Then user.Stop()
            End Sub
        user.Start()
    End Sub

    Private Function AllControls(ByVal parent As Control) As List(Of Control)
        AllControls = New List(Of Control)
        For Each c As Control In parent.Controls
            AllControls.Add(c)
            AllControls.AddRange(AllControls(c))
        Next
    End Function

End Module
