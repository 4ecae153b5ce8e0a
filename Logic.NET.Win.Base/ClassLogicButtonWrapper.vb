''' <summary>
''' Wraps a button control that can sit on a LogicFormWrapper. Its own work is limited:
''' UpdateProperties and SaveConfiguration only raise events that carry the control itself, so any
''' refresh or save is done by whoever handles them. Both constructors start CompatibilityIndex at
''' -1.
''' </summary>
Public Class ClassLogicButtonWrapper
    Inherits LogicClassControlBase
    Public Enum ButtonType As Integer
        SimpleButton = 0
        LogicButton
    End Enum
    Public Event SaveSettings(Control As LogicClassControlBase)
    Public Event AfterUpdateProperties(Control As LogicClassControlBase)
    Public Sub UpdateProperties()
        ' If no handler is attached, calling this has no effect.
        RaiseEvent AfterUpdateProperties(Me)
    End Sub
    Public Sub SaveConfiguration()
        RaiseEvent SaveSettings(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        ' If nothing assigns an index later, reading CompatibilityIndex returns -1.
        CompatibilityIndex = -1
    End Sub
    Public Sub New(_parent As LogicFormWrapper)
        MyBase.New()
        Me.CompatibilityIndex = -1
        Me.Parent = _parent
        ' When the parent is Nothing, Parent is still set to it, but the control is not added to
        ' any Controls collection.
        If _parent IsNot Nothing Then
            Parent.Controls.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' ScriptIgnore keeps these properties out of JavaScriptSerializer output.
    ''' </summary>
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public Property AllowChangeCaption As Boolean
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public Property CompatibilityName As String
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public Property CompatibilityIndex As Integer
    <System.Web.Script.Serialization.ScriptIgnore()> _
    <System.ComponentModel.Browsable(False)> _
    Public Property PropAllowConfigModify As Boolean
    <System.Web.Script.Serialization.ScriptIgnore()> _
    Public Property ButtonBaseType As ButtonType
End Class
