''' <summary>
''' Holds the process-wide time zone used by DateTimeExtended, falling back to the machine's zone
''' until a non-Nothing zone is assigned. ApplicationOffset and LocalOffset return base UTC offsets,
''' which leave out daylight saving.
''' </summary>
Public Class Globalization

    Private Shared _TimeZone As System.TimeZoneInfo = Nothing

    Public Shared Property ApplicationTimeZone() As TimeZoneInfo
        Get
            If Not _TimeZone Is Nothing Then
                Return _TimeZone
            Else
                Return TimeZoneInfo.Local
            End If
        End Get
        Set(ByVal value As TimeZoneInfo)
            _TimeZone = value
        End Set
    End Property

    Public Shared ReadOnly Property ApplicationOffset() As TimeSpan
        Get
            Return Globalization.ApplicationTimeZone.BaseUtcOffset
        End Get
    End Property

    Public Shared ReadOnly Property LocalOffset() As TimeSpan
        Get
            Return System.TimeZoneInfo.Local.BaseUtcOffset
        End Get
    End Property

End Class
