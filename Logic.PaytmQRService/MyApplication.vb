Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' FrmDisplay, through its default instance, becomes the form the application starts with.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Logic.PaytmQRService.FrmDisplay
        End Sub
    End Class
End Namespace
