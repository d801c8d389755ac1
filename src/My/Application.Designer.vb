Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.tif_player.frmTiff
        End Sub
    End Class
End Namespace
