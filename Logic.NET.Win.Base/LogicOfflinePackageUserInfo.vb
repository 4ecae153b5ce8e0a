''' <summary>
''' Holds one user's numeric code and name as a serializable pair.
''' </summary>
<Serializable()> Public Class LogicOfflinePackageUserInfo
    Public Property UserCode As Int32
    Public Property UserName As String
End Class
