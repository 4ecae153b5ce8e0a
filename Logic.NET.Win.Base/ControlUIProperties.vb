' Holds a form's window-level settings for an owning control and records which ones were
' explicitly assigned. Each setter stores the value, marks the object Initialized, records the
' property name, and calls the owner's onFormPropertyChanged with that name. HasValue lets callers
' tell an assigned value from a default, and Clear resets that tracking.
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization

Public Class ControlUIProperties
    Private _Owner As LogicClassControlBase

    ''' <summary>
    ''' It is declared without a type, so it is Object; setters store True and Clear stores False.
    ''' </summary>
    Public Property Initialized

    ''' <summary>
    ''' Holds the names of properties assigned since construction or the last Clear; HasValue reads
    ''' it.
    ''' </summary>
    Private ChangedProperties As New HashSet(Of String)

    ''' <summary>
    ''' Stored values keep their last setting; only the tracking is reset.
    ''' </summary>
    Public Sub Clear()
        Initialized = False
        ChangedProperties.Clear()
    End Sub

    Public Function HasValue(ByVal PropertyName As String) As Boolean
        Return ChangedProperties.Contains(PropertyName)
    End Function

    ''' <summary>
    ''' Assigning True, the default, still records "TopLevel" and notifies the owner.
    ''' </summary>
    Dim _TopLevel As Boolean = True
    ''' <summary>
    ''' TopLevel and Dock are excluded from both JSON and XML, while FormBorderStyle and WindowState
    ''' are excluded only from XML.
    ''' </summary>
    <ScriptIgnore()> _
    <XmlIgnore()> _
    Public Property TopLevel As Boolean
        Get
            Return _TopLevel
        End Get
        Set(value As Boolean)
            _TopLevel = value
            Initialized = True
            If Not ChangedProperties.Contains("TopLevel") Then ChangedProperties.Add("TopLevel")
            _Owner.onFormPropertyChanged("TopLevel")
        End Set
    End Property

    Dim _Dock As LogicDockStyle = LogicDockStyle.None
    <ScriptIgnore()> _
    <XmlIgnore()> _
    Public Property Dock As LogicDockStyle
        Get
            Return _Dock
        End Get
        Set(value As LogicDockStyle)
            Initialized = True
            _Dock = value
            If Not ChangedProperties.Contains("Dock") Then ChangedProperties.Add("Dock")

            _Owner.onFormPropertyChanged("Dock")
        End Set
    End Property

    Dim _FormBorderStyle As LogicFormBorderStyle = LogicFormBorderStyle.Sizable
    <XmlIgnore()> _
    Public Property FormBorderStyle As LogicFormBorderStyle
        Get
            Return _FormBorderStyle
        End Get
        Set(value As LogicFormBorderStyle)
            Initialized = True
            If Not ChangedProperties.Contains("FormBorderStyle") Then ChangedProperties.Add("FormBorderStyle")
            _FormBorderStyle = value

            _Owner.onFormPropertyChanged("FormBorderStyle")

        End Set
    End Property

    Dim _WindowState As LogicFormWindowState = LogicFormWindowState.Normal
    <XmlIgnore()> _
    Public Property WindowState As LogicFormWindowState
        Get
            Return _WindowState
        End Get
        Set(value As LogicFormWindowState)
            Initialized = True
            _WindowState = value
            If Not ChangedProperties.Contains("WindowState") Then ChangedProperties.Add("WindowState")
            _Owner.onFormPropertyChanged("WindowState")
        End Set
    End Property


    ''' <summary>
    ''' The setters call into the owner, so it must be set before any property is assigned.
    ''' </summary>
    Public Sub New(ByVal owner As Base.LogicClassControlBase)
        Me._Owner = owner
    End Sub

End Class
