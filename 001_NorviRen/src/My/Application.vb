Namespace My

    ' The start: MyType WindowsForms runs this application and shows Form1.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.NorviRen.Form1
        End Sub

        ' A file named on the command line is opened instead of the one the settings name.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            If e.CommandLine.Count > 0 Then FileName = e.CommandLine(0)
        End Sub

    End Class

End Namespace
