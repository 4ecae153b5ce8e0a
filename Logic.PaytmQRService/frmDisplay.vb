' Runs as a hidden tray form that drives a QR display device over a serial port, using settings
' read from the current user's registry. On load it validates the settings, downloads and shows
' the device home screen, clears old request files from the configured folder, and watches that
' folder for files with the request extension. Each Changed event waits for the file to be
' unlocked, reads it as JSON into DisplayRequest, dispatches on MethodName to a device call, and
' deletes the file. Saving the settings dialog re-reads the registry, repoints the watcher and
' reinitialises the device.
Imports System.IO
Imports System.Web.Script.Serialization
Imports Logic.NET.Win.Base
Imports System.Threading

Public Class FrmDisplay
    ''' <summary>
    ''' Stays Nothing after a load with invalid settings, until the settings dialog is saved.
    ''' </summary>
    Private Device As Paytm.QrDisplay
    ''' <summary>
    ''' Serial defaults here are kept when the registry value is empty; debugMode is never read from
    ''' the registry.
    ''' </summary>
    Dim mid As String = ""
    Dim posid As String = ""
    Dim portName As String
    Dim baudRate As Integer = 115200
    Dim parity As Integer = 0
    Dim databits As Integer = 8
    Dim stopBits As Integer = 1
    Dim debugMode As Integer = 2

    Dim path As String = ""
    ''' <summary>
    ''' Each dispatched request replaces this with a new device object.
    ''' </summary>
    Dim ClsQRDisplay As Paytm.QrDisplay
    Dim AppCap As String = "Paytm"

    Private Sub FrmDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetSettings()
        ' Both a merchant id and an existing folder are required. Without them the device is
        ' never contacted and no folder is watched.
        If String.IsNullOrEmpty(mid) Then
            MsgBox("Invalid settings", MsgBoxStyle.Critical, "Settings")
            Exit Sub
        End If

        If String.IsNullOrEmpty(path) OrElse Not Directory.Exists(path) Then
            MsgBox("Invalid settings", MsgBoxStyle.Critical, "Settings")
            Exit Sub
        End If
        Device = New Paytm.QrDisplay

        ' The home screen is downloaded before it is shown, using the serial settings just read.
        Device.downloadHomeScreen(mid, portName, baudRate, parity, databits, stopBits, debugMode)
        Device.showHomeScreen(mid, portName, baudRate, parity, databits, stopBits, debugMode)

        FileSystemWatcher1.Path = path
        ' Leftover request files are removed before the filter is set, so stale requests are
        ' discarded.
        DeleteAllFiles(path)
        FileSystemWatcher1.Filter = "*.paytm"
    End Sub

    Private Sub GetSettings()
        mid = GetRegistry("TxtMid")
        posid = GetRegistry("TxtPosId")
        portName = GetRegistry("TxtPortName")
        baudRate = GetRegistryNumber("TxtBaudRate", baudRate)
        parity = GetRegistryNumber("TxtParity", parity)
        databits = GetRegistryNumber("TxtDatabits", databits)
        stopBits = GetRegistryNumber("TxtStopBits", stopBits)
        ' Concatenating with "" turns a missing registry value (Nothing) into an empty string.
        path = GetRegistry("TxtPath") & ""
    End Sub

    ''' <summary>
    ''' An absent or empty value keeps Current, so 115200 stays when the baud rate is absent. A
    ''' non-numeric value gives 0.
    ''' </summary>
    Private Function GetRegistryNumber(Key As String, Current As Integer) As Integer
        Dim Value As String = GetRegistry(Key)
        ' VB string equality treats Nothing as "", so a missing value also keeps Current. Val
        ' reads leading digits, so "96x" gives 96.
        If Value = "" Then Return Current
        Return Val(Value)
    End Function

    Private Sub DeleteAllFiles(path As String)
        ' Only files directly in the folder with this extension are removed.
        Dim files() As String = Directory.GetFiles(path, "*.paytm", SearchOption.TopDirectoryOnly)
        For Each f As String In files

            File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' Changed is the only event that processes files. One write can raise several Changed events;
    ''' later ones find the file already deleted and exit at the existence check.
    ''' </summary>
    Private Sub FileSystemWatcher1_Changed(sender As Object, e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher1.Changed
        CheckFileCreated(e.FullPath)

    End Sub


    Private Sub FileSystemWatcher1_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles FileSystemWatcher1.Renamed

    End Sub

    Private Sub FileSystemWatcher1_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher1.Created

    End Sub

    Private Sub CheckFileCreated(FullPath As String)
        Try
            If Not File.Exists(FullPath) Then
                Exit Sub
            End If
            Dim counter As Integer = 0
            ' Runs on the UI thread because the watcher's SynchronizingObject is this form, so
            ' each sleep freezes the tray menu. A file still locked, or that can't be opened, after
            ' 10 checks (about 5 seconds of sleeps) is abandoned without being read or deleted.
            While True
                Try
                    If IsFileLocked(FullPath) Then
                        counter = counter + 1
                        Thread.Sleep(500)
                        If counter = 10 Then
                            Exit Sub
                        End If
                    Else
                        ' Even after the lock clears, there is a further half-second wait before
                        ' the file is read.
                        Thread.Sleep(500)
                        Exit While
                    End If
                Catch ex As Exception
                    ' Unlike the locked case, this path does not sleep, so ten quick failures end
                    ' the wait almost at once.
                    counter = counter + 1
                    If counter = 10 Then
                        Exit Sub
                    End If
                End Try
            End While
            If File.Exists(FullPath) Then
                Dim objFile As New ClassPrintFileInfo
                objFile.FileFormat = ClassPrintFileInfo.DataFileFormat.vbnetFileText
                objFile.Load(FullPath)
                Dim reader As New StreamReader(objFile.FileData)
                Dim json As String = reader.ReadToEnd
                Dim serializer As New JavaScriptSerializer()
                ' JSON keys map to DisplayRequest property names. A non-numeric Amount throws,
                ' reaches the outer Catch, and leaves the file in place.
                Dim request As DisplayRequest = serializer.Deserialize(Of DisplayRequest)(json)
                If request IsNot Nothing Then
                    ' An unknown MethodName shows nothing, but the file is still deleted.
                    Select Case request.MethodName
                        Case "DisplaySuccess"
                            ' The "" concatenations turn missing strings into "". Amount is
                            ' formatted with the current culture, so 150.5 becomes "150.5".
                            DisplaySuccess(request.Mid & "", request.OrderId & "", request.Amount & "")
                        Case "DisplayHomeScreen"
                            DisplayHomeScreen(request.Mid & "")
                        Case "DisplayQRCode"
                            DisplayQRCode(request.Mid & "", request.OrderId & "", request.QrData & "", request.Amount & "")
                    End Select
                    ' Deletion happens only when deserialization returns an object, so JSON that
                    ' yields Nothing leaves the file in the folder.
                    My.Computer.FileSystem.DeleteFile(FullPath)
                End If

            End If
        Catch ex As Exception
            ' Any failure is reported in a modal message box on the UI thread, and the file is not
            ' deleted.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' PosId is deserialized but never passed to the device.
    ''' </summary>
    Public Class DisplayRequest
        Public Property MethodName As String
        Public Property Mid As String
        Public Property QrData As String
        Public Property OrderId As String
        Public Property Amount As Decimal
        Public Property PosId As String

    End Class

    Private Function IsFileLocked(file As String) As Boolean
        Dim stream As FileStream = Nothing
        Try
            Dim fi As New FileInfo(file)
            ' An exclusive read/write open fails with IOException while another process holds the
            ' file. Other exceptions propagate to the caller's retry loop.
            stream = fi.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            If Not stream Is Nothing Then
                stream.Close()
                stream = Nothing
                ' Adds a short pause after each successful probe, on top of the caller's sleep.
                Thread.Sleep(100)
            End If
        Catch ex As IOException
            Return True
        Finally
            If Not stream Is Nothing Then stream.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The serial settings come from the registry, not the request, and the currency label is
    ''' fixed.
    ''' </summary>
    Private Sub DisplaySuccess(Mid As String, OrderId As String, amount As String)
        ClsQRDisplay = New Paytm.QrDisplay
        ClsQRDisplay.showSuccessScreen(Mid, portName, baudRate, parity, databits, stopBits, OrderId, amount, "Rs", debugMode)
    End Sub

    Private Sub DisplayHomeScreen(Mid As String)
        ClsQRDisplay = New Paytm.QrDisplay

        ClsQRDisplay.showHomeScreen(Mid, portName, baudRate, parity, databits, stopBits, debugMode)

    End Sub

    Private Sub DisplayQRCode(Mid As String, OrderId As String, qrdata As String, amount As String)
        ClsQRDisplay = New Paytm.QrDisplay

        ClsQRDisplay.displayTxnQr(Mid, portName, baudRate, parity, databits, stopBits, OrderId, amount, qrdata, "Rs", debugMode)
    End Sub

    Private Sub FrmDisplay_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Hiding the form here leaves only the tray icon and its menu.
        Me.Visible = False

    End Sub

    Private Sub HomeScreenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HomeScreenToolStripMenuItem.Click
        ' After a start with invalid settings there is no device object until the settings are saved.
        If Device Is Nothing Then Exit Sub
        Device.showHomeScreen(mid, portName, baudRate, parity, databits, stopBits, debugMode)

    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SettingsToolStripMenuItem.Click

        Dim frm As New FrmSettings()
        frm.ShowDialog()
        ' Settings are re-read after the dialog closes, the watcher moves to the folder they
        ' name, and the home screen is downloaded again with them.
        GetSettings()
        ' If the new folder does not exist, the watcher keeps its previous path, but the device is
        ' still reinitialised even when mid is empty.
        If Directory.Exists(path) Then
            FileSystemWatcher1.Path = path
            FileSystemWatcher1.Filter = "*.paytm"
        End If
        Device = New Paytm.QrDisplay
        Device.downloadHomeScreen(mid, portName, baudRate, parity, databits, stopBits, debugMode)
        Device.showHomeScreen(mid, portName, baudRate, parity, databits, stopBits, debugMode)
    End Sub

    Public Function GetRegistry(Key As String) As String
        Dim Value As String = ""
        ' The subkey is opened writable, although it is only read. A missing subkey returns "".
        Dim rkApp As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\CysaVia\" & AppCap, True)
        If rkApp IsNot Nothing Then
            ' GetValue returns Nothing for an absent name, which callers turn into "".
            Value = rkApp.GetValue(Key)
            rkApp.Close()
        End If
        Return Value
    End Function

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Answering No keeps the service running and watching.
        If MsgBox("Are you sure to exit application", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Exit") = MsgBoxResult.No Then
            Exit Sub
        End If
        ' The tray icon is hidden before exit so it does not linger in the notification area.
        NotifyIcon1.Visible = False
        Application.Exit()
    End Sub
End Class
