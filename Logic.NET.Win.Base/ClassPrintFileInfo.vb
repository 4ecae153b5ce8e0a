Imports System.IO

''' <summary>
''' A data file read whole into memory, so the file itself is free again once Load returns.
''' </summary>
Public Class ClassPrintFileInfo
    Public Enum DataFileFormat
        vbnetFileText
    End Enum

    Public Property FileFormat As DataFileFormat
    Public Property FileData As Stream

    Public Sub Load(FileName As String)
        FileData = New MemoryStream(File.ReadAllBytes(FileName))
    End Sub
End Class
