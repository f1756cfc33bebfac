Namespace My

    ' The start: frmSplash is the main form; its Load event starts everything else.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Connect.frmSplash
        End Sub

    End Class

End Namespace
