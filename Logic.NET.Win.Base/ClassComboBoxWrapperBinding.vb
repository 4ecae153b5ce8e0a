''' <summary>
''' Pairs display text with any data object; ToString returns Text, so list controls show the text
''' while Data rides along.
''' </summary>
Public Class ClassComboBoxWrapperBinding
    Public Property Text As String
    Public Property Data As Object
    Public Overrides Function ToString() As String
        Return Text
    End Function
    Public Sub New(ParaText As String, ParaData As Object)
        Text = ParaText
        Data = ParaData
    End Sub
End Class
