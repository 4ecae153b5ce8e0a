''' <summary>
''' A handler sets handled to cancel what the event announces.
''' </summary>
Public Class LogicHandledEventArgs
    Inherits EventArgs
    Public handled As Boolean
End Class

Public Class LogicFormClosingEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Public ReadOnly Property CloseReason As LogicCloseReason
    Public Sub New(CloseReason As LogicCloseReason, Cancel As Boolean)
        MyBase.New(Cancel)
        Me.CloseReason = CloseReason
    End Sub
End Class

Public Class LogicFormClosedEventArgs
    Inherits EventArgs
    Public ReadOnly Property CloseReason As LogicCloseReason
    Public Sub New(CloseReason As LogicCloseReason)
        Me.CloseReason = CloseReason
    End Sub
End Class

Public Class LogicKeyEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' Handlers report their result in PropSuccess.
''' </summary>
Public Class LogicStrfManagerEventArgs
    Inherits EventArgs
    Public Property PropSuccess As Boolean
End Class

''' <summary>
''' A message that web mode cannot show on the server; the page shows it and focuses ControlToFocus.
''' </summary>
Public Class LogicMessageException
    Inherits Exception
    Public ReadOnly Property Title As String
    Public ReadOnly Property ControlToFocus As String
    Public Sub New(Prompt As String, Title As String, ControlToFocus As String)
        MyBase.New(Prompt)
        Me.Title = Title
        Me.ControlToFocus = ControlToFocus
    End Sub
End Class

Public Class ClassObjectBase
    Public Property Data As Object
End Class
