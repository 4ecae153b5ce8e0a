''' <summary>
''' Stand-in for the SDK of the Paytm dynamic-QR display device, which can't be had here. It drives
''' no device: each call writes one line to standard output naming the screen and the values it
''' was given, and returns True.
''' </summary>
Public Class QrDisplay
    Public Function downloadHomeScreen(mid As String, portName As String, baudRate As Integer, parity As Integer, databits As Integer, stopBits As Integer, debugMode As Integer) As Boolean
        Return Report("downloadHomeScreen", mid, portName, baudRate, parity, databits, stopBits, "")
    End Function

    Public Function showHomeScreen(mid As String, portName As String, baudRate As Integer, parity As Integer, databits As Integer, stopBits As Integer, debugMode As Integer) As Boolean
        Return Report("showHomeScreen", mid, portName, baudRate, parity, databits, stopBits, "")
    End Function

    Public Function showSuccessScreen(mid As String, portName As String, baudRate As Integer, parity As Integer, databits As Integer, stopBits As Integer, orderId As String, amount As String, currency As String, debugMode As Integer) As Boolean
        Return Report("showSuccessScreen", mid, portName, baudRate, parity, databits, stopBits, " order=" & orderId & " amount=" & amount & " currency=" & currency)
    End Function

    Public Function displayTxnQr(mid As String, portName As String, baudRate As Integer, parity As Integer, databits As Integer, stopBits As Integer, orderId As String, amount As String, qrData As String, currency As String, debugMode As Integer) As Boolean
        Return Report("displayTxnQr", mid, portName, baudRate, parity, databits, stopBits, " order=" & orderId & " amount=" & amount & " currency=" & currency & " qr=" & qrData)
    End Function

    Private Function Report(screen As String, mid As String, portName As String, baudRate As Integer, parity As Integer, databits As Integer, stopBits As Integer, details As String) As Boolean
        Console.WriteLine(screen & " mid=" & mid & " port=" & portName & " baud=" & baudRate & " parity=" & parity & " databits=" & databits & " stopbits=" & stopBits & details)
        Return True
    End Function
End Class
