' Wraps a date entry field whose text is kept in _Text and, in mmyyyy format, cut down to month
' and year. ParseValue does the work: it reduces a day/month/year string to "MM/yyyy" and, unless
' asked only to normalise, recomputes the cached first and last dates of that month. The Text
' setter normalises on write. The Text getter and both month-date properties reparse on every
' read, so the caches follow the current text. Setters raise onPropertyChanged, and ScriptIgnore
' keeps the validation settings and the linked label out of JavaScriptSerializer output.
Imports System.Web.Script.Serialization

Public Class ClassLogicDateControlWrapper
    Inherits LogicClassControlBase

    Public Enum ReturnMMYYDateAsEnum
        LastDateOfMonth
        StartDateOfMonth
    End Enum
    Private m_ReturnMMYYDateAs As ReturnMMYYDateAsEnum
    Private m_PropGetMonthEndDate As String
    Private m_PropGetMonthStartDate As String
    ''' <summary>
    ''' Reparses _Text on each read whatever DateFormat is set. For February 2024 this gives 29
    ''' February, and PropGetMonthStartDate gives 1 February.
    ''' </summary>
    Public ReadOnly Property PropGetMonthEndDate As String
        Get
            ParseValue(_Text)
            Return m_PropGetMonthEndDate
        End Get
    End Property
    Public ReadOnly Property PropGetMonthStartDate As String
        Get
            ParseValue(_Text)
            Return m_PropGetMonthStartDate
        End Get
    End Property
    Public Property ReturnMMYYDateAs As ReturnMMYYDateAsEnum
        Get
            Return m_ReturnMMYYDateAs
        End Get
        Set(value As ReturnMMYYDateAsEnum)
            m_ReturnMMYYDateAs = value
            onPropertyChanged("ReturnMMYYDateAs")
        End Set
    End Property
    Public Enum DateFormatEnum
        ddmmyyyy
        mmddyyyy
        yyyymmdd
        mmyyyy
    End Enum
    Private mvarDateFormat As DateFormatEnum

    Public Property DateFormat As DateFormatEnum
        Get
            Return mvarDateFormat
        End Get
        Set(value As DateFormatEnum)
            mvarDateFormat = value
            onPropertyChanged("DateFormat")
        End Set
    End Property
    ''' <summary>
    ''' In mmyyyy the getter returns a full date, picked by ReturnMMYYDateAs, instead of the stored
    ''' month and year. Other formats return the stored text unchanged.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            If mvarDateFormat = DateFormatEnum.mmyyyy Then
                ParseValue(_Text)
                If ReturnMMYYDateAs = ReturnMMYYDateAsEnum.LastDateOfMonth Then
                    Return m_PropGetMonthEndDate
                Else
                    Return m_PropGetMonthStartDate
                End If
            Else
                Return _Text
            End If
        End Get
        Set(value As String)
            ' Nothing and null characters are removed before storing, so the comparison below sees
            ' plain text.
            If value Is Nothing Then value = String.Empty
            value = value.Replace(ControlChars.NullChar, String.Empty)
            If String.IsNullOrEmpty(value) Then value = String.Empty
            Dim mstrOldValue As String = _Text
            _Text = value
            ' Only normalises; the caches are untouched. Text of three slash parts becomes
            ' "MM/yyyy", for example 15/03/2024 gives 03/2024. Text of fewer parts is kept as
            ' typed. Three-part text that CDate rejects is stored as "".
            If mvarDateFormat = DateFormatEnum.mmyyyy Then _Text = ParseValue(_Text, True)
            ' TextChanged is raised only when the stored value really changes, and
            ' DoNotInvokeTextChanged can suppress it.
            If Not mstrOldValue = _Text Then
                Try
                    If DoNotInvokeTextChanged = False Then RaiseTextChange()
                Catch ex As Exception
                    Throw ex
                Finally
                End Try
            End If
        End Set
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_parent As LogicFormWrapper)
        MyBase.New()
        Parent = _parent
        If Not _parent Is Nothing Then Parent.Controls.Add(Me)
    End Sub
    <ScriptIgnore()>
    Public Property PromptInvalidDate As Boolean
        Get
            Return mvarPromptInvalidDate
        End Get
        Set(value As Boolean)
            mvarPromptInvalidDate = value
            onPropertyChanged("PromptInvalidDate")
        End Set
    End Property
    Private mvarPromptInvalidDate As Boolean
    <ScriptIgnore()>
    Public Property DateEntryRequired As Boolean
        Get
            Return mvarDateEntryRequired
        End Get
        Set(value As Boolean)
            mvarDateEntryRequired = value
            onPropertyChanged("DateEntryRequired")
        End Set
    End Property
    Private mvarDateEntryRequired As Boolean
    <ScriptIgnore()>
    Public Property DateRangeFrom As String
        Get
            Return mvarDateRangeFrom
        End Get
        Set(value As String)
            mvarDateRangeFrom = value
            onPropertyChanged("DateRangeFrom")
        End Set
    End Property
    Private mvarDateRangeFrom As String
    <ScriptIgnore()> _
    Public Property DateRangeTo As String
        Get
            Return mvarDateRangeTo
        End Get
        Set(value As String)
            mvarDateRangeTo = value
            onPropertyChanged("DateRangeTo")
        End Set
    End Property
    Private mvarDateRangeTo As String
    ''' <summary>
    ''' Passing true for ParaReturnParsedValueOnly returns the normalised text. Otherwise it refills
    ''' both caches and returns the date chosen by ReturnMMYYDateAs.
    ''' </summary>
    Private Function ParseValue(ParaValue As String, Optional ParaReturnParsedValueOnly As Boolean = False) As String
        Try
            Dim DateParts() As String = Split(ParaValue, "/")
            ' Only a string of three or more slash parts counts as a full date; "03/2024" passes
            ' through unchanged.
            If UBound(DateParts) > 1 Then
                ParaValue = Format(CDate(ParaValue), "MM/yyyy")
            End If
            If ParaReturnParsedValueOnly = True Then
                Return ParaValue
            End If
            ' Blank text or text that is not a date returns "" and clears the cached dates, as an
            ' exception does.
            m_PropGetMonthEndDate = ""
            m_PropGetMonthStartDate = ""
            If Trim(ParaValue) = "" Then Return ""
            If IsDate(ParaValue) = False Then Return ""
            DateParts = Split(ParaValue, "/")
            ' Part 1 is the year and part 0 the month, with the day fixed at 1. For "02/2024" this
            ' is 1 Feb 2024.
            Dim MonthDate As Date = DateSerial(CInt(DateParts(1)), CInt(DateParts(0)), 1)
            If IsDate(MonthDate) Then m_PropGetMonthStartDate = Format(MonthDate, "dd/MM/yyyy")
            If IsDate(MonthDate) Then
                ' Adding a month and then taking a day back gives the month's last day, whatever
                ' its length: from 1 Feb 2024 it reaches 29 Feb 2024.
                MonthDate = MonthDate.AddMonths(1)
                MonthDate = MonthDate.AddDays(-1)
                m_PropGetMonthEndDate = Format(MonthDate, "dd/MM/yyyy")
            End If
            If m_ReturnMMYYDateAs = ReturnMMYYDateAsEnum.LastDateOfMonth Then
                Return m_PropGetMonthEndDate
            Else
                Return m_PropGetMonthStartDate
            End If
        Catch ex As Exception
            ' Any failure, such as CInt on a non-numeric part, clears both caches and ends in the
            ' "" return below.
            m_PropGetMonthEndDate = ""
            m_PropGetMonthStartDate = ""
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Gives the month/year form without expanding it to a full date, and leaves the caches as they
    ''' are.
    ''' </summary>
    Public ReadOnly Property FormattedText As String
        Get
            If mvarDateFormat = DateFormatEnum.mmyyyy Then
                Return ParseValue(_Text, True)
            Else
                Return _Text
            End If
        End Get
    End Property
    ''' <summary>
    ''' Linked Label Control
    ''' </summary>
    <ScriptIgnore()>
    Public Property LinkedLabelControl As ClassLogicLabelWrapper
        Get
            Return _LinkedLabelControl
        End Get
        Set(value As ClassLogicLabelWrapper)
            ' Assigning a label also sets its LinkedWrapperControl back to this control, so the
            ' two are linked both ways.
            _LinkedLabelControl = value
            If Not _LinkedLabelControl Is Nothing Then
                _LinkedLabelControl.LinkedWrapperControl = Me
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing store for Text; in mmyyyy format it holds the normalised month/year string.
    ''' </summary>
    Private _Text As String
    Private _LinkedLabelControl As ClassLogicLabelWrapper
End Class
