' Routes registry reads and writes through shared events, so the actual storage is whatever the
' subscribed handlers do. It also holds a reusable response record. Calls made without a user ID
' pass "0".
Imports System.Web.Script.Serialization

Public NotInheritable Class Registry
#Region "Global Values"
    ''    'Context for getting and setting values in the registry
    Public Shared Event GetRegistryValue(ByVal KeyName As String, ByVal ValueName As String, ByVal DefaultValue As Object, ByRef Result As Object, ByVal UserID As String)
    Public Shared Event SetRegistryValue(ByVal KeyName As String, ByVal ValueName As String, ByVal Value As Object, ByVal UserID As String)
#End Region

#Region "Methods"
    Public Shared Sub SetValue(ByVal KeyName As String, ByVal ValueName As String, ByVal KeyValue As Object)
        ' With no subscribed handler, RaiseEvent does nothing and the value is dropped.
        RaiseEvent SetRegistryValue(KeyName, ValueName, KeyValue, "0")
    End Sub
    Public Shared Sub SetValue(ByVal KeyName As String, ByVal ValueName As String, ByVal KeyValue As Object, ByVal UserID As String)
        RaiseEvent SetRegistryValue(KeyName, ValueName, KeyValue, UserID)
    End Sub

    Public Shared Function GetValue(ByVal KeyName As String, ByVal ValueName As String, ByVal DefaultValue As Object) As Object
        ' Stays Nothing unless a handler assigns Result, even though DefaultValue is supplied.
        Dim vReturn As Object = Nothing
        RaiseEvent GetRegistryValue(KeyName, ValueName, DefaultValue, vReturn, "0")
        Return vReturn
    End Function

    Public Shared Function GetValue(ByVal KeyName As String, ByVal ValueName As String, ByVal DefaultValue As Object, ByVal UserID As String) As Object
        Dim vReturn As Object = Nothing
        RaiseEvent GetRegistryValue(KeyName, ValueName, DefaultValue, vReturn, UserID)
        Return vReturn
    End Function

#End Region

End Class
Public Class ResponseBase
    Public Failed As Boolean
    Public Message As String
    Public SetFocusOnCol As String
    Public SkipToNextCol As String
    Public StartDataEntry As String
    ''' <summary>
    ''' Resets every field so one instance can be reused. The strings become empty rather than
    ''' Nothing.
    ''' </summary>
    Public Sub Clear()
        Failed = False
        Message = ""
        SetFocusOnCol = ""
        SkipToNextCol = ""
        StartDataEntry = ""
    End Sub
End Class
