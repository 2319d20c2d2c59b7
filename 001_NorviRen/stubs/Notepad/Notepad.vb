' Stand-in for Notepad, the text editor that Form_Options' Edit Keywords File opens on Windows:
' a small editor for the one text file named on its command line. Ctrl+S saves it; closing with
' changes asks whether to save them.
Module Notepad

    Private Editor As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both,
                                        .WordWrap = False, .AcceptsTab = True, .Font = New Font("Monospace", 11)}
    Private FileName As String

    Sub Main(ByVal args() As String)
        FileName = args(0)
        If IO.File.Exists(FileName) Then Editor.Text = IO.File.ReadAllText(FileName)
        Editor.Modified = False
        Dim f As New Form With {.Text = IO.Path.GetFileName(FileName) & " - Notepad", .Size = New Size(640, 480)}
        f.Controls.Add(Editor)
        AddHandler Editor.KeyDown, AddressOf Editor_KeyDown
        AddHandler f.FormClosing, AddressOf Form_FormClosing
        Application.Run(f)
    End Sub

    Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyData = (Keys.Control Or Keys.S) Then
            Save()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If Editor.Modified AndAlso MsgBox("Save the changes to " & FileName & "?", MsgBoxStyle.YesNo, "Notepad") = MsgBoxResult.Yes Then Save()
    End Sub

    Private Sub Save()
        IO.File.WriteAllText(FileName, Editor.Text)
        Editor.Modified = False
    End Sub

End Module
