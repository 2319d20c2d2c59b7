''' <summary>
''' Plays the user in the next file dialog that opens: types the file's name and presses the
''' dialog's Open or Save button.
''' </summary>
Public Module FileDialogUser

    Public Sub Choose(ByVal file As String)
        Dim user As New Timer With {.Interval = 300}
        AddHandler user.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    Dim controls As List(Of Control) = AllControls(dialog)
                    Dim button As Button = controls.OfType(Of Button).FirstOrDefault(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", "")))
                    If button Is Nothing Then Continue For
                    user.Stop()
                    controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                    button.PerformClick()
                    Return
                Next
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
