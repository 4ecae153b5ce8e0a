''' <summary>
''' Adds to the base text box wrapper only a constructor that sets Parent and, if non-null, joins
''' its Controls.
''' </summary>
Public Class ClassLogicMaskedTextBoxWrapper
    Inherits ClassLogicTextBoxWrapper

    Public Sub New(_parent As LogicFormWrapper)
        Parent = _parent

        If (_parent IsNot Nothing) Then Parent.Controls.Add(Me)
    End Sub


    Public Sub New()
    End Sub
End Class
