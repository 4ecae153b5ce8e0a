Imports System.Threading
Imports System.Diagnostics
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Logic.PaytmQRService

''' <summary>
''' Drives FrmDisplay as the program starts it: settings from the registry, the folder watcher and
''' the tray menu. The device stand-in writes each screen it is asked for to standard output.
''' </summary>
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Registry key under the current user that holds the settings. The constructor empties it and
    ''' Dispose restores what was there, so each test starts from only the settings it writes.
    ''' </summary>
    Private Const SettingsKey As String = "Software\CysaVia\Paytm"
    ''' <summary>
    ''' Each test instance gets a new folder named by a GUID without hyphens, so request files from
    ''' different tests never collide.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "paytm-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Console output is redirected here, so each screen the device writes becomes a line that
    ''' Screens reads and then clears.
    ''' </summary>
    Private ReadOnly Device As New StringWriter
    Private ReadOnly SavedOut As TextWriter = Console.Out
    Private Display As FrmDisplay
    ''' <summary>
    ''' Holds the values that were under SettingsKey before the test, for Dispose to write back. It
    ''' stays empty when the key did not exist.
    ''' </summary>
    Private ReadOnly Kept As New Dictionary(Of String, Object)

    Public Sub New()
        ' Copies every existing value before the tree is deleted below, so the current user's real
        ' settings survive the test.
        Using key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SettingsKey)
            If key IsNot Nothing Then
                For Each name In key.GetValueNames
                    Kept(name) = key.GetValue(name)
                Next
            End If
        End Using
        ' False makes the delete a no-op, not an exception, when the key is absent.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Directory.CreateDirectory(Folder)
        Console.SetOut(Device)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the console before disposing the form, so anything printed while the form
        ' closes no longer lands in Device.
        Console.SetOut(SavedOut)
        If Display IsNot Nothing Then Display.Dispose()
        ' Removes what the test wrote. Old values are written back only if there were any, so a
        ' key that did not exist before stays absent.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        If Kept.Count > 0 Then
            Using key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SettingsKey)
                For Each value In Kept
                    key.SetValue(value.Key, value.Value)
                Next
            End Using
        End If
        ' Deletes recursively, so request files left unprocessed are removed too.
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Writes the settings the form reads when it starts. TxtPosId and TxtParity are not written.
    ''' The requests path defaults to the test folder, so a test passes one only to point at a
    ''' missing folder.
    ''' </summary>
    Private Sub SaveSettings(mid As String, Optional requests As String = Nothing)
        Using key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SettingsKey)
            Dim values = {"TxtMid", mid, "TxtPortName", "/dev/ttyS0", "TxtBaudRate", "9600", "TxtDatabits", "8", "TxtStopBits", "1", "TxtPath", If(requests, Folder)}
            ' Steps by two: values(i) is a name and values(i + 1) its value, so i = 0 sets TxtMid
            ' to mid.
            For i = 0 To values.Length - 1 Step 2
                key.SetValue(values(i), values(i + 1))
            Next
        End Using
    End Sub

    Private Sub StartWith(mid As String, Optional requests As String = Nothing)
        ' Settings must be in the registry before the form is constructed. DoEvents then runs
        ' queued messages, so the form's start-up output exists before the test continues.
        SaveSettings(mid, requests)
        Display = New FrmDisplay
        Display.Show()
        Application.DoEvents()
    End Sub

    Private Function Screens() As String()
        ' Empty entries are dropped, so a trailing newline adds no blank screen and an empty
        ' buffer gives an empty array.
        Dim lines = Device.ToString.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' After clearing, each call returns only the screens written since the previous call.
        Device.GetStringBuilder.Clear()
        Return lines
    End Function

    Private Sub WaitFor(done As Func(Of Boolean))
        ' Polls while pumping messages, so the form's watcher and timers on this thread still run.
        ' After 15 seconds it stops, and the final assert reports the timeout.
        Dim deadline = DateTime.Now.AddSeconds(15)
        Do Until done() OrElse DateTime.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.True(done())
    End Sub

    Private Function Request(json As String) As String()
        Dim file As String = Path.Combine(Folder, Guid.NewGuid.ToString("N") & ".paytm")
        IO.File.WriteAllText(file, json)
        ' The form deletes a request file once it has handled it, so the file's disappearance
        ' marks the point where the screens for that request have been written.
        WaitFor(Function() Not IO.File.Exists(file))
        Return Screens()
    End Function

    Private Sub ClickTray(item As String)
        ' Finds the menu item by its Name key and clicks it synchronously. Any modal box this
        ' opens must be answered by a WhenShown timer armed before the click.
        Display.ContextMenuStrip.Items(item).PerformClick()
    End Sub

    ''' <summary>
    ''' Answers the next message box with this title once it shows, and tells the title once it has.
    ''' </summary>
    Private Function Answer(title As String, result As DialogResult) As Func(Of String)
        ' Captured by both lambdas. It stays Nothing until the box is answered.
        Dim said As String = Nothing
        ' Display is excluded so the main form is never taken for the box, even when their titles
        ' match.
        WhenShown(Function(f) f.Text = title AndAlso f IsNot Display,
                  Sub(box)
                      said = box.Text
                      ' Setting DialogResult on a modal form closes it and makes ShowDialog return
                      ' that value.
                      box.DialogResult = result
                  End Sub)
        Return Function() said
    End Function

    ''' <summary>
    ''' Acts on the first open form that matches once it shows. A modal form's own message loop
    ''' keeps the timer that looks for it running.
    ''' </summary>
    Private Sub WhenShown(match As Func(Of Form, Boolean), act As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread, so act can touch controls directly.
        Dim driver As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler driver.Tick,
            Sub()
                Dim found = Application.OpenForms.Cast(Of Form).FirstOrDefault(match)
                If found Is Nothing Then Exit Sub
                ' Stopped before act runs, so each call handles exactly one form.
                driver.Stop()
                act(found)
            End Sub
        driver.Start()
    End Sub

    ''' <summary>
    ''' Device parameters every screen line carries for the settings SaveSettings writes. It shows
    ''' parity=0 although no parity is saved.
    ''' </summary>
    Private Const Port As String = " mid=MID1 port=/dev/ttyS0 baud=9600 parity=0 databits=8 stopbits=1"

    <Fact>
    Public Sub QrCodeRequestShowsTheQrWithOrderAndAmount()
        StartWith("MID1")
        ' Discards the start-up screens, so only the request's line is compared.
        Screens()
        Assert.Equal({"displayTxnQr" & Port & " order=ORD7 amount=150.5 currency=Rs qr=upi://pay?pa=shop"},
                     Request("{""MethodName"":""DisplayQRCode"",""Mid"":""MID1"",""OrderId"":""ORD7"",""QrData"":""upi://pay?pa=shop"",""Amount"":150.5,""PosId"":""P1""}"))
    End Sub

    <Fact>
    Public Sub SuccessRequestShowsTheSuccessScreen()
        StartWith("MID1")
        Screens()
        Assert.Equal({"showSuccessScreen" & Port & " order=ORD7 amount=99 currency=Rs"},
                     Request("{""MethodName"":""DisplaySuccess"",""Mid"":""MID1"",""OrderId"":""ORD7"",""Amount"":99}"))
    End Sub

    <Fact>
    Public Sub HomeScreenRequestShowsTheHomeScreenAndAnUnknownOneNothing()
        StartWith("MID1")
        Screens()
        ' Port.Substring(9) drops the nine characters " mid=MID1", so the expected line carries
        ' the request's MID9 instead of the saved mid.
        Assert.Equal({"showHomeScreen mid=MID9" & Port.Substring(9)}, Request("{""MethodName"":""DisplayHomeScreen"",""Mid"":""MID9""}"))
        ' An unknown MethodName still has its file removed, since Request waits for that, but no
        ' screen is printed.
        Assert.Empty(Request("{""MethodName"":""Refund"",""Mid"":""MID1""}"))
    End Sub

    <Fact>
    Public Sub TrayHomeScreenShowsTheHomeScreenAgain()
        StartWith("MID1")
        Screens()
        ClickTray("HomeScreenToolStripMenuItem")
        Assert.Equal({"showHomeScreen" & Port}, Screens())
    End Sub

    <Fact>
    Public Sub TraySettingsSavesTheValuesAndReloadsTheDevice()
        StartWith("MID1")
        Screens()
        Dim loaded As String = Nothing
        ' Armed before the click because ShowDialog blocks inside ClickTray; the timer ticks in
        ' the dialog's own message loop.
        WhenShown(Function(f) TypeOf f Is FrmSettings,
                  Sub(dialog)
                      ' Read before any edit, to show the dialog loads the saved mid and folder.
                      loaded = dialog.Controls("TxtMid").Text & " " & dialog.Controls("TxtPath").Text
                      Dim values = {"TxtMid", "MID2", "TxtPosId", "POS2", "TxtPortName", "/dev/ttyUSB0", "TxtBaudRate", "115200", "TxtParity", "2", "TxtDatabits", "7", "TxtStopBits", "2"}
                      For i = 0 To values.Length - 1 Step 2
                          dialog.Controls(values(i)).Text = values(i + 1)
                      Next
                      ' The AcceptButton saves the edited values and closes the dialog.
                      CType(dialog.AcceptButton, Button).PerformClick()
                  End Sub)
        ClickTray("SettingsToolStripMenuItem")
        Assert.Equal("MID1 " & Folder, loaded)
        Dim device = " mid=MID2 port=/dev/ttyUSB0 baud=115200 parity=2 databits=7 stopbits=2"
        ' Saving reloads the device: a download and then a show of the home screen, both with the
        ' new values.
        Assert.Equal({"downloadHomeScreen" & device, "showHomeScreen" & device}, Screens())
        Using key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SettingsKey)
            Assert.Equal({"POS2", Folder}, {key.GetValue("TxtPosId"), key.GetValue("TxtPath")})
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutMerchantIdWatchesNothing()
        ' Armed before StartWith, because with an empty mid the form shows a modal Settings box
        ' while starting.
        Dim said = Answer("Settings", DialogResult.OK)
        StartWith("")
        Assert.Equal("Settings", said())
        Dim file As String = Path.Combine(Folder, "r.paytm")
        IO.File.WriteAllText(file, "{""MethodName"":""DisplayHomeScreen""}")
        ' Pumps for a fixed 1.5 seconds instead of using WaitFor, because the expected outcome is
        ' that nothing happens. The file still existing shows that nothing handled it.
        Dim until = DateTime.Now.AddSeconds(1.5)
        Do While DateTime.Now < until
            Application.DoEvents()
        Loop
        Assert.True(IO.File.Exists(file))
        Assert.Empty(Screens())
    End Sub

    <Fact>
    Public Sub StartWithAMissingFolderWatchesTheFolderTheSettingsThenName()
        Dim said = Answer("Settings", DialogResult.OK)
        StartWith("MID1", Path.Combine(Folder, "missing"))
        Assert.Equal("Settings", said())
        ' In this state the tray home-screen item prints no screen.
        ClickTray("HomeScreenToolStripMenuItem")
        Assert.Empty(Screens())
        WhenShown(Function(f) TypeOf f Is FrmSettings,
                  Sub(dialog)
                      dialog.Controls("TxtPath").Text = Folder
                      CType(dialog.AcceptButton, Button).PerformClick()
                  End Sub)
        ' Saving the real folder starts the watch, as the Request below proves.
        ClickTray("SettingsToolStripMenuItem")
        ' Discards the screens the reload printed.
        Screens()
        Assert.Equal({"showHomeScreen" & Port}, Request("{""MethodName"":""DisplayHomeScreen"",""Mid"":""MID1""}"))
    End Sub

    <Fact>
    Public Sub TrayExitAsksAndQuitsOnlyOnYes()
        StartWith("MID1")
        ' Answers No first; the form must still be open afterwards.
        Dim said = Answer("Exit", DialogResult.No)
        ClickTray("ExitToolStripMenuItem")
        Assert.Equal("Exit", said())
        Assert.Contains(Display, Application.OpenForms.Cast(Of Form))
        Answer("Exit", DialogResult.Yes)
        ClickTray("ExitToolStripMenuItem")
        Assert.DoesNotContain(Display, Application.OpenForms.Cast(Of Form))
        ' Takes the quit message that Exit posts, so later tests' message boxes stay open.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ProgramStartsWithTheHomeScreenRemovesStaleRequestsAndWatches()
        ' The program runs as a separate process, so only the registry settings are prepared here
        ' and no form is created in the test.
        SaveSettings("MID1")
        ' A stale request present before start must be deleted without being shown. The
        ' non-request file must stay.
        IO.File.WriteAllText(Path.Combine(Folder, "old.paytm"), "{""MethodName"":""DisplaySuccess""}")
        IO.File.WriteAllText(Path.Combine(Folder, "keep.txt"), "")
        Dim lines As New Collections.Concurrent.ConcurrentQueue(Of String)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogicPaytmQRService.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using program As Process = Process.Start(info)
            AddHandler program.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then lines.Enqueue(e.Data)
            program.BeginOutputReadLine()
            Try
                ' Two start-up lines are expected. If the program exits early, the wait ends and
                ' its error output is asserted empty, so the error text shows in the failure.
                WaitFor(Function() lines.Count = 2 OrElse program.HasExited)
                Assert.Equal("", If(program.HasExited, program.StandardError.ReadToEnd, ""))
                WaitFor(Function() Not IO.File.Exists(Path.Combine(Folder, "old.paytm")))
                Assert.True(IO.File.Exists(Path.Combine(Folder, "keep.txt")))
                IO.File.WriteAllText(Path.Combine(Folder, "r.paytm"), "{""MethodName"":""DisplayHomeScreen"",""Mid"":""MID1""}")
                WaitFor(Function() lines.Count = 3)
                ' Exactly three lines: the two start-up screens and one for r.paytm. old.paytm
                ' added none, since no success screen appears.
                Assert.Equal({"downloadHomeScreen" & Port, "showHomeScreen" & Port, "showHomeScreen" & Port}, lines)
            Finally
                ' Killed in Finally, so a failed assertion never leaves the program running.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub
End Class
