Namespace My

    ' The start: MyType WindowsForms runs this application and shows Form1.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.QuataZo.Form1
        End Sub

    End Class

End Namespace
