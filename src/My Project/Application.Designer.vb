Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PWS更新服務員.Frm_PWS更新服務員
        End Sub

    End Class

End Namespace
