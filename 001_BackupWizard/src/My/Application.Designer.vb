Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Backup_Wizard.Wizard
        End Sub

    End Class

End Namespace
