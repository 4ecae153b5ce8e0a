Imports System.Web.Script.Serialization

''' <summary>
''' Base of every wrapper and of LogicFormWrapper. The host links its own control through
''' LinkedUIControl and redraws it when the events below are raised.
''' </summary>
Public Class LogicClassControlBase
    ''' <summary>
    ''' The host subscribes to these to keep its linked control in step. Only PropertyChanged and
    ''' FormPropertyChanged say which property changed, and they say it as a name string.
    ''' </summary>
    Public Event ControlCollectionChanged(Sender As Object, e As EventArgs)
    Public Event LinkedControlUpdated(Sender As Object, e As EventArgs)
    Public Event TextChanged(Sender As Object, e As EventArgs)
    Public Event PropertyChanged(Sender As Object, PropertyName As String)
    Public Event FormPropertyChanged(Sender As Object, PropertyName As String)
    Public Event BringToFrontRequested(Sender As Object)

    ''' <summary>
    ''' ScriptIgnore keeps JavaScriptSerializer from writing this member. The same applies to the
    ''' children, the linked UI object and the two event flags, so a serialized control carries only
    ''' its text, size and visibility.
    ''' </summary>
    <ScriptIgnore()>
    Public Property Parent As LogicFormWrapper

    ''' <summary>
    ''' WithEvents lets _Controls_Changed hear the list's events and pass them on as one
    ''' ControlCollectionChanged.
    ''' </summary>
    Private WithEvents _Controls As New GenericListWrapper(Of LogicClassControlBase)
    <ScriptIgnore()>
    Public ReadOnly Property Controls As GenericListWrapper(Of LogicClassControlBase)
        Get
            Return _Controls
        End Get
    End Property

    ''' <summary>
    ''' Only ItemsChanged, ItemRemoved and IndexRemoved are wired here, and their arguments are
    ''' dropped. Hosts only learn that the children changed, not how.
    ''' </summary>
    Private Sub _Controls_Changed() Handles _Controls.ItemsChanged, _Controls.ItemRemoved, _Controls.IndexRemoved
        RaiseEvent ControlCollectionChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' A System.Windows.Forms.Control on the desktop, a System.Web.UI.Control on the web.
    ''' </summary>
    Private _LinkedUIControl As Object
    <ScriptIgnore()>
    Public Property LinkedUIControl As Object
        Get
            Return _LinkedUIControl
        End Get
        Set(value As Object)
            _LinkedUIControl = value
            ' Raised on every set, even when the same object or Nothing is set again.
            RaiseEvent LinkedControlUpdated(Me, New EventArgs)
        End Set
    End Property

    ''' <summary>
    ''' When True, Text still stores new values but raises no TextChanged.
    ''' </summary>
    <ScriptIgnore()>
    Public Property DoNotInvokeTextChanged As Boolean
    <ScriptIgnore()>
    Public Property SupressEvents As Boolean

    Private _Text As String = ""
    Public Overridable Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            ' A repeat of the current value returns here and raises nothing. VB string equality
            ' also treats Nothing and "" as equal, so switching between them raises nothing
            ' either.
            If _Text = value Then Exit Property
            _Text = value
            If DoNotInvokeTextChanged = False Then RaiseTextChange()
        End Set
    End Property

    ''' <summary>
    ''' VB lets only the declaring class raise an event, so derived wrappers use this to raise
    ''' TextChanged.
    ''' </summary>
    Protected Sub RaiseTextChange()
        RaiseEvent TextChanged(Me, New EventArgs)
    End Sub

    Private _Width, _Height As Integer
    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            ' Unlike Text, Width, Height and Visible raise PropertyChanged on every set, even when
            ' the value is unchanged.
            _Width = value
            onPropertyChanged("Width")
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            _Height = value
            onPropertyChanged("Height")
        End Set
    End Property

    Private _Visible As Boolean = True
    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            onPropertyChanged("Visible")
        End Set
    End Property

    Public Sub BringToFront()
        RaiseEvent BringToFrontRequested(Me)
    End Sub

    ''' <summary>
    ''' Protected Friend: the assembly and derived classes can report a property change by name, as
    ''' ControlUIProperties does in the tests.
    ''' </summary>
    Protected Friend Sub onPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, PropertyName)
    End Sub

    ''' <summary>
    ''' Friend only, so code outside this assembly cannot raise FormPropertyChanged. The tests show
    ''' it reaching the owning form with names such as Dock and WindowState.
    ''' </summary>
    Friend Sub onFormPropertyChanged(PropertyName As String)
        RaiseEvent FormPropertyChanged(Me, PropertyName)
    End Sub
End Class
