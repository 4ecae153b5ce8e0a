''' <summary>
''' Mirrors this container's logical children into the Controls collection of its linked UI control.
''' When its own child collection changes or its linked UI control is replaced, it walks the
''' children again. Children that already have a UI control are added if not yet present. Children
''' without one get a handler, so they are attached later when they raise LinkedControlUpdated.
''' Building it with a parent form also registers it in that form's Controls.
''' </summary>
Public Class ClassLogicContainerWrapper
    Inherits LogicClassControlBase

    Public Sub New()
    End Sub
    Public Sub New(_parent As LogicFormWrapper)
        MyBase.New()
        Parent = _parent
        If Not _parent Is Nothing Then Parent.Controls.Add(Me)
    End Sub
    Private Sub ClassLogicContainerWrapper_ControlCollectionChanged(Sender As Object, e As System.EventArgs) Handles Me.ControlCollectionChanged
        ReSetChildControls()
    End Sub
    Private Sub ClassLogicContainerWrapper_LinkedControlUpdated(Sender As Object, e As System.EventArgs) Handles Me.LinkedControlUpdated
        ReSetChildControls()
    End Sub
    Private Sub ReSetChildControls()
        If Not LinkedUIControl Is Nothing Then
            ' The typed loop variable casts each item, so an item of another type throws
            ' InvalidCastException.
            For Each Child As LogicClassControlBase In Controls
                ' Set any child Controls
                If Not Child.LinkedUIControl Is Nothing Then
                    ' The Contains check lets this loop rerun after each change without adding a
                    ' UI control twice.
                    If LinkedUIControl.Controls.Contains(Child.LinkedUIControl) = False Then LinkedUIControl.Controls.Add(Child.LinkedUIControl)
                Else
                    ' A child with no linked control yet is attached later, when it raises
                    ' LinkedControlUpdated. The handler is removed first so reruns don't add it twice.
                    RemoveHandler Child.LinkedControlUpdated, AddressOf ChildLinkedControlUpdated
                    AddHandler Child.LinkedControlUpdated, AddressOf ChildLinkedControlUpdated
                End If
            Next
        End If
    End Sub
    Private Sub ChildLinkedControlUpdated(Sender As Object, e As System.EventArgs)
        ' Sender is the child that raised the event.
        Dim Child As LogicClassControlBase = CType(Sender, LogicClassControlBase)
        If Not Child.LinkedUIControl Is Nothing Then
            If LinkedUIControl.Controls.Contains(Child.LinkedUIControl) = False Then LinkedUIControl.Controls.Add(Child.LinkedUIControl)
        End If
    End Sub
End Class
