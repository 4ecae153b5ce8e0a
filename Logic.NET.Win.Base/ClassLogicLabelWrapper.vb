' Holds the settings of a label-like control on a form. A LogicFormWrapper passed to the
' constructor becomes its Parent, and the control adds itself to that parent's Controls. Every
' public property carries ScriptIgnore, so JavaScriptSerializer skips them all. UpdateProperties
' and SaveConfiguration do no work themselves: they only raise AfterUpdateProperties and
' SaveSettings with this instance, so subscribers carry out the update or save. Checked is the
' only property with a backing field, and setting it fires both change notifications.
Imports System.ComponentModel, System.Web.Script.Serialization
Imports System.Drawing

Public Class ClassLogicLabelWrapper
    Inherits LogicClassControlBase


    ''' <summary>
    ''' Raised by the Checked setter on every assignment, even when the new value equals the old
    ''' one.
    ''' </summary>
    Public Event CheckedChanged(Sender As Object, e As EventArgs)

    Public Event SaveSettings(Control As LogicClassControlBase)
    Public Event AfterUpdateProperties(Control As LogicClassControlBase)

    Public Sub UpdateProperties()
        RaiseEvent AfterUpdateProperties(Me)

    End Sub

    Public Sub SaveConfiguration()

        RaiseEvent SaveSettings(Me)
    End Sub


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' With a Nothing argument, Parent is set to Nothing and the control is not added to any
    ''' Controls collection.
    ''' </summary>
    Public Sub New(_parent As LogicFormWrapper)
        MyBase.New()

        Parent = _parent
        If _parent IsNot Nothing Then
            Parent.Controls.Add(Me)
        End If


    End Sub

    <ScriptIgnore>
    Public Property PropRequired() As Boolean

    <Browsable(False), ScriptIgnore>
    Public Property PropBaseLabel() As String

    <ScriptIgnore>
    Public Property PropRequiredColor() As Color = Color.Blue

    <ScriptIgnore>
    Public Property PropDefaultColor() As Color = Color.Black

    <ScriptIgnore>
    Public Property PropShowChecked() As Boolean

    <ScriptIgnore>
    Public Property PropHandleMouseDown() As Boolean

    <ScriptIgnore>
    Public Property PropBoundControl() As String

    <ScriptIgnore>
    Public Property PropBoundControlIndex() As Integer = -1

    <ScriptIgnore>
    Public Property PropBoundControlFocused() As Boolean


    <ScriptIgnore>
    Public Property PropErrorMessage() As String


    <ScriptIgnore>
    Public Property TabControlIndex() As Integer

    <ScriptIgnore>
    Public Property TabControlName() As String

    <ScriptIgnore>
    Public Property AllowChangeCaption() As Boolean

    <ScriptIgnore>
    Public Property AllowChangeIsRequired() As Boolean

    <ScriptIgnore>
    Public Property PropBoundControlType() As enumBoundControlValueType

    <ScriptIgnore>
    Public Property PropBoundControlValueToValidate() As enumPropertyToValidate

    <ScriptIgnore>
    Public Property TextForNilValue() As String

    <ScriptIgnore>
    Public Property CheckForNilValue() As Boolean

    <ScriptIgnore>
    Public Property PropExpression() As String

    <ScriptIgnore>
    Public Property CompatibilityName() As String

    <ScriptIgnore>
    Public Property CompatibilityIndex As Integer = -1

    <Browsable(False), ScriptIgnore>
    Public Property PropAllowConfigModify() As Boolean

    <Browsable(False), ScriptIgnore>
    Public Property PropClassLabelCommon() As Object

#Region "FLAG(S)"
    <ScriptIgnore>
    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' The field is stored before either notification fires, so handlers of CheckedChanged
            ' and onPropertyChanged read the new value. There is no equality check, so assigning
            ' the same value still notifies both.
            _Checked = value
            RaiseEvent CheckedChanged(Me, New EventArgs())
            onPropertyChanged("Checked")
        End Set
    End Property

    <ScriptIgnore>
    Public Property AllowChangeModifyFlag() As Boolean

    <ScriptIgnore>
    Public Property PropDoNotAllowModify() As Boolean

    <ScriptIgnore>
    Public Property AllowChangedReadOnlyFlag() As Boolean

    <ScriptIgnore>
    Public Property PropReadOnly() As Short

#End Region

#Region "INTERLINKED CONTROLS"
    <ScriptIgnore>
    Public Property LinkedWrapperControl As LogicClassControlBase
#End Region

#Region "FIELDS"

    ''' <summary>
    ''' Backing store for Checked. In this class, only the Checked accessors read or write it.
    ''' </summary>
    Dim _Checked As Boolean
#End Region


End Class
