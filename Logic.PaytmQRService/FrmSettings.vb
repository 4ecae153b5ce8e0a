''' <summary>
''' Edits the values that FrmDisplay.GetSettings reads. Each text box is loaded from and saved to the
''' registry value of its own name.
''' </summary>
Public Class FrmSettings
    Dim AppCap As String = "Paytm"

    Private Function SettingBoxes() As TextBox()
        Return {TxtMid, TxtPosId, TxtPortName, TxtBaudRate, TxtParity, TxtDatabits, TxtStopBits, TxtPath}
    End Function

    Private Sub FrmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim rkApp As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\CysaVia\" & AppCap)
        If rkApp Is Nothing Then Exit Sub
        For Each txt As TextBox In SettingBoxes()
            txt.Text = rkApp.GetValue(txt.Name) & ""
        Next
        rkApp.Close()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim rkApp As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CysaVia\" & AppCap)
        For Each txt As TextBox In SettingBoxes()
            rkApp.SetValue(txt.Name, txt.Text)
        Next
        rkApp.Close()
        Me.Close()
    End Sub
End Class
