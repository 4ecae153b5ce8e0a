Public Module ModWinBase
    ''' <summary>
    ''' Formats a number with a Visual Basic format pattern such as "#", "#0.00" or "###,###".
    ''' </summary>
    Public Function FormatNumber(Value As Object, Pattern As String) As String
        Return Format(CDec(Value), Pattern)
    End Function
End Module
