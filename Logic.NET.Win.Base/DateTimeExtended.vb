' Wraps a DateTimeOffset in a value type that pairs a clock reading with a UTC offset and relies
' on the application-wide offset from Globalization. Constructors and Parse that get no explicit
' offset take the machine's local offset, or zero for a Utc kind. TryParse, TryParseExact, the
' round-trip and dd/MM/yyyy readers, FromOADate and FromObject label or shift values to
' ApplicationOffset through AtApplicationOffset, SwitchOffset or the private DateTime
' constructors. Equality, ordering and subtraction work on UTC ticks, so they compare instants,
' while EqualsExact also needs the same clock reading and offset. ToString and GetDateTimeFormats
' print only the clock reading, and ToRoundTripString writes the offset too.
Imports System.Globalization
Imports System.Runtime.Serialization
Imports System
Imports System.Globalization.CultureInfo
Imports Logic.NET.Win.Base.Globalization

<Serializable()> _
Public Structure DateTimeExtended
    Implements IComparable, IFormattable, IConvertible, ISerializable, IComparable(Of DateTimeExtended), IEquatable(Of DateTimeExtended)

    ''' <summary>
    ''' The only state. No method assigns it outside the constructors, so arithmetic and conversion
    ''' methods return new values and leave this one unchanged.
    ''' </summary>
    Private mDatetimeOffset As DateTimeOffset

    Public ReadOnly Property DatetimeOffSet() As DateTimeOffset
        Get
            Return mDatetimeOffset
        End Get
    End Property

    Public Shared ReadOnly Property MinValue() As DateTimeExtended
        Get
            Return New DateTimeExtended(DateTimeOffset.MinValue)
        End Get
    End Property

    Public Shared ReadOnly Property MaxValue() As DateTimeExtended
        Get
            Return New DateTimeExtended(DateTimeOffset.MaxValue)
        End Get
    End Property

    'Date
    Friend ReadOnly Property [Date]() As DateTimeOffset
        Get
            ' Midnight of the clock-reading date, built from an Unspecified DateTime, so
            ' DateTimeOffset labels it with the machine's local offset for that date.
            Return New DateTimeOffset(mDatetimeOffset.Date)
        End Get
    End Property

    Friend ReadOnly Property DateTime() As DateTime
        Get
            ' The clock reading without its offset. DateTimeOffset.DateTime always has Unspecified
            ' kind.
            Return mDatetimeOffset.DateTime()
        End Get
    End Property

    Public ReadOnly Property Day() As Integer
        Get
            Return mDatetimeOffset.Day
        End Get
    End Property

    Public ReadOnly Property DayOfWeek() As DayOfWeek
        Get
            Return mDatetimeOffset.DayOfWeek()
        End Get
    End Property

    Public ReadOnly Property DayOfYear() As Integer
        Get
            Return mDatetimeOffset.DayOfYear()
        End Get
    End Property

    Public ReadOnly Property Hour() As Integer
        Get
            Return mDatetimeOffset.Hour()
        End Get
    End Property

    Public ReadOnly Property Millisecond() As Integer
        Get
            Return mDatetimeOffset.Millisecond()
        End Get
    End Property

    Public ReadOnly Property Minute() As Integer
        Get
            Return mDatetimeOffset.Minute()
        End Get
    End Property

    Public ReadOnly Property Month() As Integer
        Get
            Return mDatetimeOffset.Month
        End Get
    End Property

    Public Shared ReadOnly Property Now() As DateTimeExtended
        Get
            ' Reference comparison. Until a zone is assigned, ApplicationTimeZone returns
            ' TimeZoneInfo.Local itself, so this branch keeps the machine's full offset, daylight
            ' saving included.
            If ApplicationTimeZone Is TimeZoneInfo.Local Then
                Return New DateTimeExtended(DateTimeOffset.Now)
            Else
                ' Otherwise the same instant is shown at ApplicationOffset, the zone's base
                ' offset, which leaves out daylight saving. An assigned zone that equals the local
                ' one but is a different instance also lands here.
                Return New DateTimeExtended(DateTimeOffset.Now).SwitchOffset(ApplicationOffset)
            End If
        End Get
    End Property

    Public ReadOnly Property Offset() As TimeSpan
        Get
            Return mDatetimeOffset.Offset()
        End Get
    End Property

    Public ReadOnly Property Second() As Integer
        Get
            Return mDatetimeOffset.Second()
        End Get
    End Property

    Public ReadOnly Property Ticks() As Long
        Get
            Return _
                mDatetimeOffset.Ticks
        End Get
    End Property

    Public ReadOnly Property TimeOfDay() As TimeSpan
        Get
            Return mDatetimeOffset.TimeOfDay
        End Get
    End Property

    Public ReadOnly Property UtcDateTime() As DateTimeExtended
        Get
            ' Wraps the UTC clock reading. Its Ticks are what the equality operators compare.
            Return _
                New DateTimeExtended(mDatetimeOffset.UtcDateTime)
        End Get
    End Property

    Public Shared ReadOnly Property UtcNow() As DateTimeExtended
        Get
            ' Both branches yield the current instant as a UTC reading. The first passes through
            ' SwitchOffset, which drops ticks below a millisecond.
            If ApplicationTimeZone IsNot TimeZoneInfo.Local Then
                Dim dt As DateTimeExtended = New DateTimeExtended(DateTimeOffset.Now).SwitchOffset(ApplicationOffset)
                Return New DateTimeExtended(dt.DatetimeOffSet.UtcDateTime)
            Else
                Return New DateTimeExtended(DateTimeOffset.UtcNow)
            End If
        End Get
    End Property

    Public ReadOnly Property UtcTicks() As Long
        Get
            ' Ticks of the instant read at UTC, used by every ordering operator. Example: 10:00
            ' +02:00 and 08:00 +00:00 give equal UtcTicks.
            Return UtcDateTime.Ticks()
        End Get
    End Property

    Public ReadOnly Property Year() As Integer
        Get
            Return mDatetimeOffset.Year()
        End Get
    End Property

    Public ReadOnly Property Kind() As DateTimeKind
        Get
            Return mDatetimeOffset.DateTime.Kind

        End Get
    End Property

    Public Sub New(ByVal ticks As Long, ByVal kind As DateTimeKind)
        ' A Utc kind gets offset zero. A Local or Unspecified kind takes the machine's local
        ' offset for that date, not ApplicationOffset.
        mDatetimeOffset = New DateTimeOffset(New DateTime(ticks, kind))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer)
        ' With no offset given, DateTimeOffset labels this Unspecified midnight with the machine's
        ' local offset for that date. The other part-based overloads without an offset or a Utc
        ' kind do the same.
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, 0, 0, 0, DateTimeKind.Unspecified))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal calendar As Calendar)
        ' Forwards to the full calendar overload: year, month and day are read in that calendar
        ' and stored as the matching Gregorian reading.
        Me.New(Year, month, day, 0, 0, 0, 0, calendar, DateTimeKind.Unspecified)
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, 0, DateTimeKind.Unspecified))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal kind As DateTimeKind)
        ' Kind Utc yields offset zero, and Local or Unspecified yields the machine's offset for
        ' that date. The overloads that take a kind further down follow the same rule.
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, kind))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal calendar As Calendar)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, 0, calendar, DateTimeKind.Unspecified))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, DateTimeKind.Unspecified))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer, ByVal kind As DateTimeKind)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, kind))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer, ByVal calendar As Calendar)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, calendar, DateTimeKind.Unspecified))
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer, ByVal calendar As Calendar, ByVal kind As DateTimeKind)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, calendar, kind))
    End Sub

    Public Sub New(ByVal ticks As Long, ByVal offset As TimeSpan)
        Dim dt As New DateTime(ticks, DateTimeKind.Unspecified)
        ' The ticks are a clock reading, not UTC ticks: 10:00 with offset +02:00 is the instant
        ' 08:00 UTC. The offset must be whole minutes within 14 hours either way, or
        ' DateTimeOffset throws.
        mDatetimeOffset = New DateTimeOffset(dt, offset)
    End Sub

    Public Sub New(ByVal datetimeoffset As DateTimeOffset)
        ' Kept exactly as given, offset included.
        mDatetimeOffset = datetimeoffset
    End Sub

    Private Sub New(ByVal dateTime As DateTime)
        ' A non-Utc reading is rebuilt as Unspecified down to the millisecond, so finer ticks are
        ' lost and DateTimeOffset applies the machine's local offset for that date.
        If Not dateTime.Kind = DateTimeKind.Utc Then
            Dim dt As New DateTime(dateTime.Year, dateTime.Month, dateTime.Day, dateTime.Hour, dateTime.Minute, dateTime.Second, dateTime.Millisecond, DateTimeKind.Unspecified)
            mDatetimeOffset = New DateTimeOffset(dt)
        Else
            mDatetimeOffset = New DateTimeOffset(dateTime, Offset)
        End If
    End Sub

    Private Sub New(ByVal dateTime As DateTime, ByVal offset As TimeSpan)
        ' Rebuilding as Unspecified lets DateTimeOffset accept any valid offset. A Local-kind
        ' DateTime whose offset differs from the machine's would make it throw. Ticks below a
        ' millisecond are dropped.
        If Not dateTime.Kind = DateTimeKind.Utc Then
            Dim dt As New DateTime(dateTime.Year, dateTime.Month, dateTime.Day, dateTime.Hour, dateTime.Minute, dateTime.Second, dateTime.Millisecond, DateTimeKind.Unspecified)
            mDatetimeOffset = New DateTimeOffset(dt, offset)
        Else
            ' A Utc reading always gets offset zero, whatever offset was passed in.
            mDatetimeOffset = New DateTimeOffset(dateTime, New TimeSpan(0, 0, 0, 0))
        End If
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal offset As TimeSpan)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, 0, DateTimeKind.Unspecified), offset)
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer, ByVal offset As TimeSpan)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, DateTimeKind.Unspecified), offset)
    End Sub

    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer, ByVal hour As Integer, ByVal minute As Integer, ByVal second As Integer, ByVal millisecond As Integer, ByVal calendar As Calendar, ByVal offset As TimeSpan)
        mDatetimeOffset = New DateTimeOffset(New DateTime(Year, month, day, hour, minute, second, millisecond, calendar, DateTimeKind.Unspecified), offset)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If
    End Sub

    Public Function Add(ByVal timeSpan As TimeSpan) As DateTimeExtended
        ' Every Add method keeps the current offset and moves only the clock reading. A result
        ' outside the DateTimeOffset range throws ArgumentOutOfRangeException.
        Return New DateTimeExtended(mDatetimeOffset.Add(timeSpan))
    End Function

    Public Function AddDays(ByVal days As Double) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddDays(days))
    End Function

    Public Function AddHours(ByVal hours As Double) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddHours(hours))
    End Function

    Public Function AddMilliseconds(ByVal milliseconds As Double) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddMilliseconds(milliseconds))
    End Function

    Public Function AddMinutes(ByVal minutes As Double) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddMinutes(minutes))
    End Function

    Public Function AddMonths(ByVal months As Integer) As DateTimeExtended
        ' Month-end days are clamped: the 31st plus one month into a 30-day month gives the 30th.
        Return New DateTimeExtended(mDatetimeOffset.AddMonths(months))
    End Function

    Public Function AddSeconds(ByVal seconds As Double) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddSeconds(seconds))
    End Function

    Public Function AddTicks(ByVal ticks As Long) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddTicks(ticks))
    End Function

    Public Function AddYears(ByVal years As Integer) As DateTimeExtended
        Return New DateTimeExtended(mDatetimeOffset.AddYears(years))
    End Function

    Public Shared Function Compare(ByVal first As DateTimeExtended, ByVal second As DateTimeExtended) As Integer
        ' Instants are compared, as by the < operator: 10:00 +02:00 is earlier than 09:00 +00:00.
        Return DateTimeOffset.Compare(first.DatetimeOffSet, second.DatetimeOffSet)
    End Function

    Public Function CompareTo(ByVal other As DateTimeExtended) As Integer _
        Implements IComparable(Of DateTimeExtended).CompareTo
        ' Both sides go through the same conversion path. The sign of the comparison is returned
        ' as exactly -1, 0 or 1.
        Dim t1 As DateTime = other.UtcDateTime.DateTime.ToUniversalTime
        Dim t2 As DateTime = UtcDateTime.DateTime.ToUniversalTime
        If (DateTime.Compare(t2, t1) > 0) Then
            Return 1
        Else
            If (DateTime.Compare(t2, t1) < 0) Then
                Return -1
            Else
                Return 0
            End If
        End If
    End Function

    Public Function EqualsExact(ByVal other As DateTimeOffset) As Boolean
        ' Stricter than =, since the clock reading, the offset and the kind must all match.
        ' Example: 10:00 +02:00 and 08:00 +00:00 are = but not EqualsExact.
        Return (DateTime.Compare(Me.DateTime, other.DateTime) = 0 AndAlso Offset = other.Offset AndAlso _
                DateTime.Kind = other.DateTime.Kind)
    End Function

    Public Shared Operator +(ByVal d As DateTimeExtended, ByVal t As TimeSpan) As DateTimeExtended
        ' The offset is kept and only the clock reading moves. The TimeSpan - operator behaves the
        ' same way.
        Return New DateTimeExtended(d.DatetimeOffSet + t)
    End Operator

    Public Shared Operator =(ByVal d1 As DateTimeExtended, ByVal d2 As DateTimeExtended) As Boolean
        ' Compares UTC readings, so values written at different offsets can be equal.
        Return d1.UtcDateTime.Ticks() = d2.UtcDateTime.Ticks
    End Operator

    Public Shared Operator >(ByVal t1 As DateTimeExtended, ByVal t2 As DateTimeExtended) As Boolean
        ' These operators compare the instant, never the clock reading, so a later reading at a
        ' larger offset can still be the smaller value.
        Return t1.UtcTicks > t2.UtcTicks
    End Operator

    Public Shared Operator >=(ByVal t1 As DateTimeExtended, ByVal t2 As DateTimeExtended) As Boolean
        Return t1.UtcTicks >= t2.UtcTicks
    End Operator

    Public Shared Operator <>(ByVal t1 As DateTimeExtended, ByVal t2 As DateTimeExtended) As Boolean
        Return Not (t1.UtcTicks = t2.UtcTicks)
    End Operator

    Public Shared Operator <(ByVal t1 As DateTimeExtended, ByVal t2 As DateTimeExtended) As Boolean
        Return t1.UtcTicks < t2.UtcTicks
    End Operator

    Public Shared Operator <=(ByVal t1 As DateTimeExtended, ByVal t2 As DateTimeExtended) As Boolean
        Return t1.utcTicks <= t2.utcTicks
    End Operator

    Public Shared Operator -(ByVal d As DateTimeExtended, ByVal t As TimeSpan) As DateTimeExtended
        Return New DateTimeExtended(d.DatetimeOffSet - t)
    End Operator

    Public Shared Operator -(ByVal left As DateTimeExtended, ByVal right As DateTimeExtended) As TimeSpan
        ' Subtracts the UTC readings, so the offsets are accounted for: 10:00 +02:00 minus 09:00
        ' +00:00 is 08:00 − 09:00, minus one hour.
        Return _
            left.UtcDateTime().DateTime - right.UtcDateTime().DateTime
    End Operator

    Public Shared Function Parse(ByVal input As String) As DateTimeExtended
        ' An offset in the text is kept. Text without one takes the machine's local offset for
        ' that date. The other Parse and ParseExact overloads behave the same way.
        Return New DateTimeExtended(DateTimeOffset.Parse(input))
    End Function

    Public Shared Function Parse(ByVal input As String, ByVal formatProvider As IFormatProvider) As DateTimeExtended
        Return New DateTimeExtended(DateTimeOffset.Parse(input, formatProvider, DateTimeStyles.None))
    End Function

    Public Shared Function Parse(ByVal input As String, ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles) As DateTimeExtended
        ' Styles such as AssumeUniversal or AssumeLocal decide the offset given to text that has
        ' none.
        Return New DateTimeExtended(DateTimeOffset.Parse(input, formatProvider, styles))
    End Function

    Public Shared Function ParseExact(ByVal input As String, ByVal format As String, ByVal formatProvider As IFormatProvider) As DateTimeExtended
        ' The whole input must match the format in formatProvider's conventions, or
        ' FormatException is thrown.
        Return New DateTimeExtended(DateTimeOffset.ParseExact(input, format, formatProvider, DateTimeStyles.None))
    End Function

    Public Shared Function ParseExact(ByVal input As String, ByVal format As String, ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles) As DateTimeExtended
        Return New DateTimeExtended(DateTimeOffset.ParseExact(input, format, formatProvider, styles))
    End Function

    Public Shared Function ParseExact(ByVal input As String, ByVal formats As String(), ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles) As DateTimeExtended
        ' Succeeds when any one of the formats matches the input.
        Return New DateTimeExtended(DateTimeOffset.ParseExact(input, formats, formatProvider, styles))
    End Function

    Public Function Subtract(ByVal value As DateTimeExtended) As TimeSpan
        ' Same result as the - operator: UTC readings are subtracted, so the two offsets may
        ' differ.
        Return _
            UtcDateTime.DateTime.Subtract(value.UtcDateTime.DateTime)
    End Function

    Public Function Subtract(ByVal value As TimeSpan) As DateTimeExtended
        Return New DateTimeExtended(Me.mDatetimeOffset.UtcDateTime.Subtract(value))
    End Function

    Public Function ToFileTime() As Long
        ' Windows file time counts from the instant, so the same instant gives the same result at
        ' any offset.
        Return mDatetimeOffset.ToFileTime()
    End Function

    Public Function ToOffset(ByVal offset As TimeSpan) As DateTimeExtended
        Return SwitchOffset(offset)
    End Function

    Public Function ToUniversalTime() As DateTimeExtended
        ' Same instant at offset zero, so the clock reading becomes the UTC one.
        Return SwitchOffset(New TimeSpan(0, 0, 0, 0))
    End Function

    Public Shared Function TryParse(ByVal input As String, ByRef result As DateTimeExtended) As Boolean
        Dim dt As Date
        ' Date.TryParse reads the text by the current culture's conventions.
        Dim success As Boolean = Date.TryParse(input, dt)
        If success = True Then
            ' On failure, result is left as it was. Text with a zone designator keeps its instant,
            ' shown at ApplicationOffset.
            result = New DateTimeExtended(AtApplicationOffset(dt))
        End If

        Return success
    End Function

    Public Shared Function TryParse(ByVal input As String, ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles, ByRef result As DateTimeExtended) As Boolean
        Dim dt As Date
        ' With AdjustToUniversal or AssumeUniversal in styles, the parsed Date is Utc, so
        ' AtApplicationOffset shifts it instead of just labelling it.
        Dim success As Boolean = Date.TryParse(input, formatProvider, styles, dt)
        If success = True Then
            result = New DateTimeExtended(AtApplicationOffset(dt))
        End If

        Return success
    End Function

    Public Shared Function TryParseExact(ByVal input As String, ByVal format As String, ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles, ByRef result As DateTimeExtended) As Boolean
        Dim dt As Date
        ' The input must match the format exactly, in formatProvider's conventions.
        Dim success As Boolean = Date.TryParseExact(input, format, formatProvider, styles, dt)
        If success = True Then
            result = New DateTimeExtended(AtApplicationOffset(dt))
        End If

        Return success
    End Function

    Public Shared Function TryParseExact(ByVal input As String, ByVal formats As String(), ByVal formatProvider As IFormatProvider, ByVal styles As DateTimeStyles, ByRef result As DateTimeExtended) As Boolean
        Dim dt As Date
        ' Succeeds when any one of the formats matches, with the same ApplicationOffset handling.
        Dim success As Boolean = DateTime.TryParseExact(input, formats, formatProvider, styles, dt)
        If success = True Then
            result = New DateTimeExtended(AtApplicationOffset(dt))
        End If

        Return success
    End Function

    ''' <summary>
    ''' An Unspecified clock reading is labelled with ApplicationOffset. A Local or Utc one, from
    ''' text with a zone designator, keeps its instant and is shifted to ApplicationOffset.
    ''' </summary>
    Private Shared Function AtApplicationOffset(ByVal dt As Date) As DateTimeOffset
        ' DateTimeOffset accepts any valid offset for an Unspecified reading, so the parsed clock
        ' reading is kept. Example: 10:00 with ApplicationOffset +05:00 stays 10:00 at +05:00.
        If dt.Kind = DateTimeKind.Unspecified Then Return New DateTimeOffset(dt, ApplicationOffset)
        ' A Local reading first takes the machine's offset for its date and a Utc one takes zero,
        ' then ToOffset moves the instant. Example: 10:00 Z with ApplicationOffset +05:00 becomes
        ' 15:00 +05:00.
        Return New DateTimeOffset(dt).ToOffset(ApplicationOffset)
    End Function

    Public Overloads Function Equals(ByVal other As DateTimeExtended) As Boolean _
        Implements IEquatable(Of DateTimeExtended).Equals
        ' Goes through the = operator, so it tests for the same instant, unlike EqualsExact.
        Return UtcDateTime = other.UtcDateTime
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer _
        Implements IComparable.CompareTo
        ' Another DateTimeExtended is compared by instant. Otherwise DateTime.CompareTo accepts
        ' only a DateTime or Nothing, and any other object throws ArgumentException.
        If TypeOf obj Is DateTimeExtended Then Return CompareTo(CType(obj, DateTimeExtended))
        Return mDatetimeOffset.DateTime().CompareTo(obj)
    End Function

    Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
        ' Reports TypeCode.DateTime, the code of the clock reading.
        Return mDatetimeOffset.DateTime().GetTypeCode()
    End Function

#Region "IConvertible"

    Private Function ToBoolean(ByVal provider As IFormatProvider) As Boolean _
        Implements IConvertible.ToBoolean
        ' This and the other Private numeric, Boolean and Char conversions throw
        ' InvalidCastException with a message naming the target type.
        Throw New InvalidCastException("DateTimeExtended cannot be converted to boolean")
    End Function

    Private Function ToChar(ByVal provider As IFormatProvider) As Char _
        Implements IConvertible.ToChar
        Throw New InvalidCastException("DateTimeExtended cannot be converted to char")
    End Function

    Private Function ToSByte(ByVal provider As IFormatProvider) As SByte _
        Implements IConvertible.ToSByte
        Throw New InvalidCastException("DateTimeExtended cannot be converted to byte")
    End Function

    Private Function ToByte(ByVal provider As IFormatProvider) As Byte _
        Implements IConvertible.ToByte
        Throw New InvalidCastException("DateTimeExtended cannot be converted to byte")
    End Function

    Private Function ToInt16(ByVal provider As IFormatProvider) As Short _
        Implements IConvertible.ToInt16
        Throw New InvalidCastException("DateTimeExtended cannot be converted to int")
    End Function

    Private Function ToUInt16(ByVal provider As IFormatProvider) As UShort _
        Implements IConvertible.ToUInt16
        Throw New InvalidCastException("DateTimeExtended cannot be converted to UInt16")
    End Function

    Private Function ToInt32(ByVal provider As IFormatProvider) As Integer _
        Implements IConvertible.ToInt32
        Throw New InvalidCastException("DateTimeExtended cannot be converted to Int32")
    End Function

    Private Function ToUInt32(ByVal provider As IFormatProvider) As UInteger _
        Implements IConvertible.ToUInt32
        Throw New InvalidCastException("DateTimeExtended cannot be converted to UInt32")
    End Function

    Public Function ToInt64(ByVal provider As IFormatProvider) As Long _
        Implements IConvertible.ToInt64
        Throw New NotImplementedException
    End Function

    Public Function ToUInt64(ByVal provider As IFormatProvider) As ULong _
        Implements IConvertible.ToUInt64
        Throw New NotImplementedException
    End Function

    Private Function ToSingle(ByVal provider As IFormatProvider) As Single _
        Implements IConvertible.ToSingle
        Throw New InvalidCastException("DateTimeExtended cannot be converted to Single")
    End Function

    Private Function ToDouble(ByVal provider As IFormatProvider) As Double _
        Implements IConvertible.ToDouble
        Throw New InvalidCastException("DateTimeExtended cannot be converted to Double")
    End Function

    Public Function ToDecimal(ByVal provider As IFormatProvider) As Decimal _
        Implements IConvertible.ToDecimal
        Throw New NotImplementedException
    End Function

    Private Function ToDateTime(ByVal provider As IFormatProvider) As DateTime Implements IConvertible.ToDateTime
        ' The offset is dropped, so two values at the same instant but at different offsets
        ' convert to different DateTimes.
        Return mDatetimeOffset.DateTime
    End Function


#End Region

    Public Shared Function FromBinary(ByVal dateData As Long) As DateTimeExtended
        ' The kind stored in dateData picks the path in the private constructor. A Local or
        ' Unspecified result is rebuilt to the millisecond and takes the machine's local offset.
        Dim dt = DateTime.FromBinary(dateData)
        Return (New DateTimeExtended(dt))
    End Function

    Public Shared Function FromFileTime(ByVal fileTime As Long) As DateTimeExtended
        ' The file time's instant is shifted to ApplicationOffset.
        Return New DateTimeExtended(DateTimeOffset.FromFileTime(fileTime).ToOffset(ApplicationOffset))
    End Function

    Public Shared Function FromFileTimeUtc(ByVal fileTime As Long) As DateTimeExtended
        Return New DateTimeExtended(DateTime.FromFileTimeUtc(fileTime), ApplicationOffset)
    End Function

    Public Shared Function FromOADate(ByVal d As Double) As DateTimeExtended
        ' FromOADate returns an Unspecified reading, so it is labelled with ApplicationOffset
        ' without any shift.
        Return New DateTimeExtended(DateTime.FromOADate(d), ApplicationOffset)
    End Function

    Public Function GetDateTimeFormats() As String()
        Return GetDateTimeFormats(CultureInfo.CurrentCulture)
    End Function

    Public Function GetDateTimeFormats(ByVal provider As IFormatProvider) As String()
        ' Only the clock reading reaches the formatter. The offset is not passed to it.
        Return mDatetimeOffset.DateTime.GetDateTimeFormats(provider)
    End Function

    Public Function GetDateTimeFormats(ByVal format As Char) As String()
        Return GetDateTimeFormats(format, CultureInfo.CurrentCulture)
    End Function

    Public Function GetDateTimeFormats(ByVal format As Char, ByVal provider As IFormatProvider) As String()
        Return mDatetimeOffset.DateTime.GetDateTimeFormats(format, provider)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the instant, as Equals compares it.
        Return mDatetimeOffset.GetHashCode
    End Function

    Public Overrides Function ToString() As String
        ' Prints the clock reading in the current culture with no offset, so 10:00 +02:00 and
        ' 10:00 +00:00 print alike.
        Return mDatetimeOffset.DateTime.ToString
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
        ' Offset specifiers in the format cannot show Offset, because the DateTime given to the
        ' formatter carries no offset.
        Return mDatetimeOffset.DateTime.ToString(format)
    End Function

    Public Function IsDaylightSavingTime() As Boolean
        ' DateTime.IsDaylightSavingTime judges the Unspecified reading by the machine's local zone
        ' rules, not by Offset or ApplicationTimeZone.
        Return mDatetimeOffset.DateTime().IsDaylightSavingTime
    End Function

    Public Overloads Function ToString(ByVal formatProvider As IFormatProvider) As String _
        Implements IConvertible.ToString
        Return mDatetimeOffset.DateTime.ToString(formatProvider)
    End Function

    Public Shared Function IsLeapYear(ByVal year As Integer) As Boolean
        ' Year must lie between 1 and 9999, or DateTime.IsLeapYear throws
        ' ArgumentOutOfRangeException.
        Return DateTime.IsLeapYear(year)
    End Function

    Public Overloads Function ToString(ByVal format As String, _
                                       ByVal formatProvider As IFormatProvider) As String _
        Implements IFormattable.ToString
        ' Reached through String.Format and other IFormattable callers. The offset is left out
        ' here as well.
        Return mDatetimeOffset.DateTime.ToString(format, formatProvider)
    End Function

    Private Function ToType(ByVal conversionType As Type, ByVal provider As IFormatProvider) As Object _
        Implements IConvertible.ToType
        Return Nothing
    End Function

    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) _
        Implements ISerializable.GetObjectData
        Throw New NotImplementedException
    End Sub

    Public Function SwitchOffset(ByVal offset As TimeSpan) As DateTimeExtended
        ' The reading moves to UTC by subtracting the current Offset, then forward by the new
        ' offset, so the instant is unchanged. Example: 10:00 +02:00 to +05:00 gives 10:00 − 2h =
        ' 08:00, then + 5h = 13:00, labelled +05:00. The private constructor drops ticks below a
        ' millisecond, and the new offset must be whole minutes within 14 hours.
        Return New DateTimeExtended((DateTime - Me.Offset) + offset, offset)
    End Function

    Public Function ToddMMyyyy() As String
        ' InvariantCulture keeps '/' as the separator. Under another culture, the '/' in this
        ' format would print as that culture's date separator.
        Const format = "dd/MM/yyyy"
        Return ToString(format, InvariantCulture)
    End Function

    Public Shared Function FromRoundTripString(ByVal s As String) As DateTimeExtended
        Dim format = "O"
        ' Text without a zone suffix parses as Unspecified and is labelled with ApplicationOffset.
        ' Text with a Z or an offset keeps its instant, shown at ApplicationOffset.
        Return _
            New DateTimeExtended(AtApplicationOffset(Date.ParseExact(s, format, InvariantCulture)))
    End Function

    Public Function ToRoundTripString() As String
        ' "O" on the DateTimeOffset writes the offset after the clock reading, so the text keeps
        ' the instant.
        Const format = "O"
        Return mDatetimeOffset.ToString(format, InvariantCulture)
    End Function

    Public Shared Function FromddMMyyyy(ByVal s As String) As DateTimeExtended
        Const format = "dd/MM/yyyy"
        ' A mismatch throws FormatException. The parsed midnight is Unspecified, so it is labelled
        ' with ApplicationOffset without a shift.
        Dim dt As Date = Date.ParseExact(s, format, InvariantCulture)
        Return _
            New DateTimeExtended(dt, ApplicationOffset)
    End Function

    Public Shared Function FromObject(ByVal o As Object) As DateTimeExtended
        ' Checks run in order: a DateTime, then a DateTimeOffset, then a string in dd/MM/yyyy
        ' form. Anything else, Nothing included, throws InvalidCastException.
        If TypeOf o Is DateTime Then
            ' A non-Utc DateTime keeps its clock reading, labelled with ApplicationOffset. A Utc
            ' one gets offset zero.
            Return _
                New DateTimeExtended(CType(o, DateTime), ApplicationOffset)
        ElseIf TypeOf o Is DateTimeOffset Then
            ' Kept as is, its own offset included.
            Return New DateTimeExtended(CType(o, DateTimeOffset))
        ElseIf TypeOf o Is String AndAlso _
               IsDateddMMyyyy(CStr(o)) Then
            Return FromddMMyyyy(CStr(o))
        End If
        Throw New InvalidCastException("Object cannot be converted to type DateTimeExtended")
    End Function

    Public Shared Function IsDateddMMyyyy(ByVal s As String) As Boolean
        Const format = "dd/MM/yyyy"
        Dim d As DateTime
        ' DateTimeStyles.None rejects surrounding whitespace, and Nothing gives False instead of
        ' throwing.
        Return DateTime.TryParseExact(s, format, InvariantCulture, DateTimeStyles.None, d)
    End Function

    Public Shared Function IsDate(ByVal s As String, ByVal format As String) As Boolean
        Dim d As Date
        ' The same check as IsDateddMMyyyy, with a format chosen by the caller and still in the
        ' invariant culture.
        Return _
            [DateTime].TryParseExact(s, format, InvariantCulture, DateTimeStyles.None, d)
    End Function


    Public Shared Function IsDate(ByVal o As Object) As Boolean
        ' Typed date values count without further checks. Strings count only in dd/MM/yyyy form,
        ' the only string form FromObject accepts.
        If TypeOf (o) Is DateTime OrElse TypeOf (o) Is DateTimeExtended OrElse TypeOf (o) Is DateTimeOffset Then
            Return True
        ElseIf TypeOf (o) Is String Then
            Return IsDateddMMyyyy(CType(o, String))
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The clock reading is labelled with the machine's offset for that date and then shifted.
    ''' Example: with a local offset of +01:00 and ApplicationOffset +05:00, 10:00 becomes 14:00
    ''' at +05:00. The offset includes daylight saving, and a Utc-kind input keeps offset zero
    ''' before the shift.
    ''' </summary>
    Public Shared Function FromLocalDateTime(ByVal d As DateTime) As DateTimeExtended
        Return _
                    New _
                        DateTimeExtended( _
                        d, _
                        System.TimeZoneInfo.Local.GetUtcOffset(d)).SwitchOffset(ApplicationOffset)
    End Function

    'Cast to DateTimeExtended based on Local System DateTime - Important for
    'bridging in legacy code
    Public Shared Function FromSystemLocalDateTime(ByVal d As DateTime) As DateTimeExtended
        ' Same steps and result as FromLocalDateTime.
        Return _
            New _
                DateTimeExtended( _
                d, _
                System.TimeZoneInfo.Local.GetUtcOffset(d)).SwitchOffset(ApplicationOffset)
    End Function

End Structure
