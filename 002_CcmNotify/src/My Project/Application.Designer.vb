Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CcmNotify.CcmNotify
        End Sub

    End Class

End Namespace
