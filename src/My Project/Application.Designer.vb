Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.telUpdatePeldadexEmailSettings.frmTelUpdatePeldadexEmailSettings
        End Sub
    End Class
End Namespace
