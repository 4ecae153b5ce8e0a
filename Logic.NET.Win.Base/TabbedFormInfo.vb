''' <summary>
''' Plain public fields with no checks; both stay Nothing until assigned.
''' </summary>
Public Class TabbedFormInfo
    Public Text As String 'a nazwa Caption strony
    Public URL As String 'adres formatki do uruchomienia
End Class
