' Holds an offline package's service settings, company, branch, bill series and user details, and
' several timestamps, and turns them into a Base64 string and back. ToString runs the whole object
' through a BinaryFormatter and Base64-encodes the bytes. FromString decodes such a string,
' deserializes it through a nested binder that admits only this class and a few mscorlib types,
' and copies the result's properties onto the current instance.
Imports System
Imports System.IO
Imports System.Text


Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> Public Class LogicOfflinePackageInfo
    Public Property ServiceEndpoint As String
    Public Property ServiceUserName As String
    Public Property ServicePassword As String

    Public Property CompanyName As String
    Public Property CompanyShortName As String
    Public Property CompanyCode As Int32
    Public Property BranchCode As Int32
    Public Property BranchName As String
    Public Property BillSeriesCode As Int32
    Public Property BillSeriesName As String
    Public Property LogicUserCode As Int32
    Public Property LogicUserName As String
    Public Property ActivatedOn As DateTime?
    Public Property LastUpdateInstalledOn As DateTime?
    Public Property DataDownloadedOn As DateTime?


    Property PendingBillsSentOn As DateTime?
    Property StockSynchronizedAt As DateTime?

    ''' <summary>
    ''' Each of the four dates checked here that has a value adds one line; with only
    ''' DataDownloadedOn and LastUpdateInstalledOn set the result has two lines, and with none set
    ''' it is an empty string.
    ''' </summary>
    ReadOnly Property Status As String
        Get
            Dim StatusText As New System.Text.StringBuilder()

            If Me.DataDownloadedOn IsNot Nothing Then
                StatusText.AppendLine("Data downloaded at : " & Me.DataDownloadedOn)
            End If

            If Me.PendingBillsSentOn IsNot Nothing Then
                StatusText.AppendLine("Pending Bills sent at: " & Me.PendingBillsSentOn)
            End If

            If Me.StockSynchronizedAt IsNot Nothing Then
                StatusText.AppendLine("Stock Synchronized at: " & Me.StockSynchronizedAt)
            End If

            If Me.LastUpdateInstalledOn IsNot Nothing Then
                StatusText.AppendLine("Application update installed on: " & Me.LastUpdateInstalledOn)
            End If

            Return StatusText.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The Base64 text returned here is the input FromString expects.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return Me.StringSerialize(Me)
    End Function


    ''' <summary>
    ''' Invalid Base64 makes Convert.FromBase64String throw, and a type the binder rejects raises
    ''' SerializationException; neither is caught, so both leave this method.
    ''' </summary>
    Public Function FromString(ByVal Data As String) As Boolean
        Dim obj As LogicOfflinePackageInfo = StringDeSerialize(Data)
        If obj IsNot Nothing Then
            With obj
                Me.ServiceEndpoint = .ServiceEndpoint
                Me.ServicePassword = .ServicePassword
                Me.ServiceUserName = .ServiceUserName

                Me.CompanyName = .CompanyName
                Me.CompanyShortName = .CompanyShortName
                Me.CompanyCode = .CompanyCode
                Me.BranchCode = .BranchCode
                Me.BranchName = .BranchName
                Me.BillSeriesCode = .BillSeriesCode
                Me.BillSeriesName = .BillSeriesName
                Me.LogicUserCode = .LogicUserCode
                Me.LogicUserName = .LogicUserName
                Me.LastUpdateInstalledOn = .LastUpdateInstalledOn
            End With
        End If
        Return True
    End Function

    Private Function StringSerialize(ByVal obj As Object) As String
        Dim bytes As Byte()

        Dim stream As New MemoryStream
        Dim binaryFormatter As New BinaryFormatter
        binaryFormatter.Serialize(stream, obj)

        ' convert to Base64 string 
        stream.Seek(0, SeekOrigin.Begin)
        bytes = stream.ToArray
        stream.Close()
        Return Convert.ToBase64String(bytes)
    End Function

    Private Function StringDeSerialize(ByVal serializedString As String) As Object
        ' convert string to byte array 
        Dim bytes As Byte() = Convert.FromBase64String(serializedString)

        ' deserialize using a memorystream 
        Dim stream As New MemoryStream
        stream.Write(bytes, 0, bytes.Length)
        ' Rewinding is required: after Write the position is at the end, and Deserialize reads
        ' from the current position.
        stream.Seek(0, SeekOrigin.Begin)
        Dim binaryFormatter As New BinaryFormatter
        ' Setting the binder before Deserialize sends every type named in the stream through
        ' BindToType first.
        binaryFormatter.Binder = New PackageInfoBinder()
        Dim Res As Object = binaryFormatter.Deserialize(stream)

        stream.Close()
        Return Res
    End Function

    ' only the types this package is made of may be read back
    Private Class PackageInfoBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Returning Nothing lets the formatter resolve the type itself from the names in the
        ''' stream, so it means the type is accepted; any name not matched falls through to the
        ''' throw and stops the whole deserialization.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(LogicOfflinePackageInfo).FullName Then Return Nothing
            If assemblyName IsNot Nothing AndAlso assemblyName.StartsWith("mscorlib,") Then
                ' The nullable date is matched by prefix because its full generic name also
                ' carries the assembly-qualified DateTime argument.
                If typeName = "System.String" OrElse typeName = "System.Int32" OrElse typeName = "System.DateTime" OrElse typeName.StartsWith("System.Nullable`1[[System.DateTime,") Then Return Nothing
            End If
            Throw New SerializationException("Unexpected type in package data: " & typeName)
        End Function
    End Class
End Class
