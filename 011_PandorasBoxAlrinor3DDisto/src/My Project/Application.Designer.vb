Namespace My

    ' The application starts with the Main window and ends when it closes.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PandorasBoxAlrinor3DDisto.Main
        End Sub

    End Class

End Namespace
